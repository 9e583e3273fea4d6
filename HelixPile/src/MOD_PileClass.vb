' Wraps one helical pile with its results and its load sets, and draws the pile in elevation on a
' GDI+ surface. Pile forwards every geometry query to MyPile. Stage edits go to MyPile and to the
' load groups together, so their per-stage arrays stay the same length. Copy and ModifyUnits pass
' the pile and its load groups through the same steps. Draw maps model X/Z to screen pixels using
' the GraphSetting scale and reversal flags. It paints the embedded shaft, any grout, the external
' casing, the fins, the helix plates, an optional header plate, the upper shaft and, last, the
' stress-ratio labels. Result sizing depends on nPlates, which reads the anchor in HelicalAnchors
' chosen by MyPile.Index.
Imports HelixPile.MOD_Capacities
Imports HelixPile.MOD_Geotechnical
Imports HelixPile.MOD_Laterals
Imports HelixPile.MOD_MathGeoPile
Imports HelixPile.MOD_ConcCheck
Imports HelixPile.MOD_3D_Project
Imports HelixPile.ModMain
''' <summary>
''' Module containing the main class for PILE creation
''' </summary>
''' <remarks></remarks>
Partial Module MOD_PileClass
#Region "CLASS PILE"
    ''' <summary>
    ''' Class containing geometry and behaviour of Piles
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class Pile
        ''' <summary>
        ''' MyPile holds the geometry, the per-stage activity array and the positioned plates; the
        ''' accessors, Draw and the stage methods all read or change it.
        ''' </summary>
        Public MyPile As New Helical_Pile
        ''' <summary>
        ''' MyRes holds the per-stage results; Draw reads stress colours and GEO/STR ratios from it,
        ''' and Redim_ResultsNstages resizes it to the stage count and plate count.
        ''' </summary>
        Public MyRes As New HelicalPileResults
        ''SIMPLE LOADS
        Public MyLoads As New LoadGroup ''' COMBINATIONS FROM SIMPLE LOADS WITHOUT KEEP TRACK OF BASIC LOAD CASES SYSTEM
        ''' <summary>
        ''' myLoadsTrap keeps a list of loads and a list of combinations; Copy fills another pile's
        ''' two lists with the copyme result of each entry rather than sharing the lists.
        ''' </summary>
        Public myLoadsTrap As New TrapLoadGroup ''' COMBINATIONS FROM TRAP. LOAD SUPERPOSITION
        Public myLoadsZel As New LoadGroup ''' COMBINATIONS COMPATIBLE WITH ZIA

        Private graphicObjects As New List(Of GraphicsObjectInt)
        Public graphicObjects3dSoil As New List(Of GraphicsObjectInt) ''lINK TO GRAPHICOBJECT IN XYTABLEFILE.XSOIL3D

#Region "Geometry"
        ''' <summary>
        ''' Returns the name of the pile
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Name() As String
            Name = MyPile.Name
        End Function

        ''' <summary>
        ''' Returns the Z/Elevation coordinate
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Z() As Double
            Z = MyPile.Z
        End Function

        ''' <summary>
        ''' Returns the X coordinate
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function X() As Double
            X = MyPile.X
        End Function

        ''' <summary>
        ''' Returns the Y coordinate
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Y()
            Y = MyPile.Y
        End Function

        ''' <summary>
        ''' Returns the inclination (degree) from vertical
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Angle() As Double
            Angle = MyPile.Angle
        End Function


        ''' <summary>
        ''' Returns the inclination in plan (degree) 0-->aligned with +x
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function AnglePlan() As Double
            AnglePlan = MyPile.AnglePlan
        End Function

        ''' <summary>
        ''' Returns the length of the fixed length or length from tip in soil
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Lfix() As Double
            Lfix = MyPile.Lfix
        End Function

        ''' <summary>
        ''' Returns the free length or length from top surface to reach soil
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Lfree() As Double
            Lfree = MyPile.Lfree
        End Function


        Public Function GetLength() As Double
            GetLength = MyPile.GetLength()
        End Function


        ''' <summary>
        ''' MyTB supplies the section data used for drawing: shaft Dp, external pipe or RC casing,
        ''' fins and the number of helices. HasPlate, EmbedDX, Bplate and Tplate control the
        ''' optional header plate. Every pen, brush and path created here is disposed before
        ''' returning.
        ''' </summary>
        Public Sub Draw(ByRef g As System.Drawing.Graphics, ByVal MyTB As Helical_Anchor, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As System.Drawing.Font, Optional ByRef HasPlate As Boolean = False, Optional ByRef EmbedDX As Double = 0, Optional ByRef Bplate As Double = 0, Optional ByRef Tplate As Double = 0)
            Dim i As Integer
            Dim ix As Integer
            Dim iy As Integer
            Dim ix2 As Integer
            Dim iy2 As Integer
            Dim ix3 As Integer
            Dim iy3 As Integer
            Dim Mypen As New System.Drawing.Pen(Color.DimGray)
            Dim x1 As Single
            Dim y1 As Single
            Dim Mybrush As New System.Drawing.SolidBrush(Color.Black)
            Dim sX As Double = MyG.ScaleX
            Dim sY As Double = MyG.ScaleY
            Dim omegaX As Integer
            Dim omegaY As Integer
            Dim xmin As Double
            Dim ymin As Double
            Dim cos_aplan As Double

            ' AnglePlan is in degrees. Its cosine scales only the horizontal run of the axis, so
            ' AnglePlan 60 halves the X offset, and AnglePlan 90 removes it, drawing the pile as
            ' vertical in this view.
            cos_aplan = Math.Cos(AnglePlan() / 360 * 2 * Math.PI)
            ' With a reversed axis, the sign flips and the origin becomes the maximum bound, so
            ' the far edge of the range lands on Xo (or Yo).
            If Not MyG.ReverseX Then
                omegaX = 1
                xmin = MyG.Xmin
            Else
                omegaX = -1
                xmin = MyG.Xmax
            End If
            If Not MyG.ReverseY Then
                omegaY = 1
                ymin = MyG.Ymin
            Else
                omegaY = -1
                ymin = MyG.Ymax
            End If

            ' Head position in pixels, for example X = 2, Xmin = 0, sX = 50, Xo = 10 gives ix =
            ' 110; the Double result is rounded when stored in the Integer.
            ix = Xo + ((MyPile.X - xmin) * omegaX * sX)
            iy = Yo + ((MyPile.Z - ymin) * omegaY * sY)

            ' With a header plate, the head point moves back along the axis by the embedment: X
            ' drops by Embed·cos(Angle)·cos_aplan and Z rises by Embed·sin(Angle).
            If HasPlate Then
                Dim Embed As Double = EmbedDX * MyI.ConvDX
                ix = Xo + (((MyPile.X - (Embed) * Math.Cos(MyPile.Angle * Math.PI / 180.0) * cos_aplan) - xmin) * omegaX * sX)
                iy = Yo + (((MyPile.Z + (Embed) * Math.Sin(MyPile.Angle * Math.PI / 180.0)) - ymin) * omegaY * sY)
            End If


            ' The axis drops Z by L·sin(Angle) and moves X by L·cos(Angle)·cos_aplan, so Angle 90
            ' gives a vertical pile. ix2/iy2 lie at Lfree from the head and ix3/iy3 at the tip,
            ' Lfree + Lfix.
            ix2 = Xo + (((MyPile.X - MyPile.Lfree * Math.Cos(MyPile.Angle * Math.PI / 180.0) * cos_aplan) - xmin) * omegaX * sX)
            iy2 = Yo + (((MyPile.Z - MyPile.Lfree * Math.Sin(MyPile.Angle * Math.PI / 180.0)) - ymin) * omegaY * sY)
            ix3 = Xo + (((MyPile.X - (MyPile.Lfree + MyPile.Lfix) * Math.Cos(MyPile.Angle * Math.PI / 180.0) * cos_aplan) - xmin) * omegaX * sX)
            iy3 = Yo + (((MyPile.Z - (MyPile.Lfree + MyPile.Lfix) * Math.Sin(MyPile.Angle * Math.PI / 180.0)) - ymin) * omegaY * sY)
            ' Dashed, 6-pixel, dim-gray settings stay in effect only when the pile is inactive in
            ' this stage; the active branch replaces them.
            Mypen.Color = System.Drawing.Color.DimGray
            Mypen.DashStyle = Drawing2D.DashStyle.Dash
            Mypen.Width = 6
            Dim MYGRAD As Drawing2D.LinearGradientBrush
            Dim p1 As PointF, p2 As PointF, p3 As PointF, p4 As PointF, p5 As PointF, p6 As PointF

            '''''''''SHAFT TUBE
            Dim WW As Integer = Math.Max(MyTB.Dp * MyI.ConvDX * sX, 2)
            Dim W2 As Integer = MyPile.ShaftGroutDiameter * MyI.ConvDX * sX
            ' One path object is reused for the lower shaft, then the casing, then the upper
            ' shaft; it is reset before each reuse.
            Dim myGraphicsPath As New Drawing2D.GraphicsPath()
            ' Set when an RC casing with a positive LrcONLY exists; the upper-shaft polygon then
            ' starts at LrcONLY instead of at the head.
            Dim Ritest As Boolean = False ''''HAS RIR on the EXTERNAL TUBE
            Dim pRitop, pRibot As System.Drawing.PointF
            If MyPile.IsActive(MyStage) Then
                Mypen.DashStyle = Drawing2D.DashStyle.Solid
                Mypen.Color = Color.Black
                Mypen.Width = 2
                ' The width is at least the grout diameter in pixels and at least WW + 2. For
                ' example, WW = 10 and a 0.3 grout diameter at sX = 50 give 15 pixels, so the
                ' grout band shows wider than the shaft.
                Mypen.Width = Math.Max(Math.Max(Mypen.Width, MyPile.ShaftGroutDiameter * MyI.ConvDX * sX), WW + 2)
                If ShowTransparentB Then
                    Mypen.Color = Color.FromArgb(TranLevel, Mypen.Color.R, Mypen.Color.G, Mypen.Color.B)
                End If
                ' Grout is a thick gray line from the tip (or the limited grout end) up to the
                ' Lfree point; it is drawn before the shaft so the shaft covers its middle.
                If MyPile.ShaftIsGrouted Then
                    Dim Mypen2 As New Drawing.Pen(Color.Gray, Mypen.Width)
                    If ShowTransparentB Then
                        Mypen2.Color = Color.FromArgb(TranLevel, Mypen2.Color.R, Mypen2.Color.G, Mypen2.Color.B)
                    End If
                    Dim ix2p As Integer = ix3
                    Dim iy2p As Integer = iy3
                    ' The grout end is placed at Lfree + Lfix − offset from the head, clamped at
                    ' 0. For example, Lfree 2, Lfix 8 and offset 3 put it 7 along the axis.
                    If MyPile.ShaftGroutLimitLength Then
                        ix2p = Xo + (((MyPile.X - Math.Max(MyPile.Lfree + MyPile.Lfix - MyPile.ShaftGrout_Offset, 0) * Math.Cos(MyPile.Angle * Math.PI / 180.0) * cos_aplan) - xmin) * omegaX * sX)
                        iy2p = Yo + ((((MyPile.Z) - Math.Max(MyPile.Lfree + MyPile.Lfix - MyPile.ShaftGrout_Offset, 0) * Math.Sin(MyPile.Angle * Math.PI / 180.0)) - ymin) * omegaY * sY)
                    End If
                    g.DrawLine(Mypen2, ix2p, iy2p, ix2, iy2)
                    Mypen2.Dispose()

                End If
                ' Each corner sits WW/2 off the axis: sin(Angle) on X and cos(Angle)·cos_aplan on
                ' Y. p2/p4 are at the head, p1/p5 at Lfree and p3/p6 at the tip, and they build
                ' both shaft polygons.
                p2.X = CSng(ix - WW * Math.Sin(MyPile.Angle * Math.PI / 180.0) / 2.0)
                p2.Y = CSng(iy - WW * Math.Cos(MyPile.Angle * Math.PI / 180.0) / 2.0 * cos_aplan)
                p4.X = CSng(ix + WW * Math.Sin(MyPile.Angle * Math.PI / 180.0) / 2.0)
                p4.Y = CSng(iy + WW * Math.Cos(MyPile.Angle * Math.PI / 180.0) / 2.0 * cos_aplan)

                p1.X = CSng(ix2 - WW * Math.Sin(MyPile.Angle * Math.PI / 180.0) / 2.0)
                p1.Y = CSng(iy2 - WW * Math.Cos(MyPile.Angle * Math.PI / 180.0) / 2.0 * cos_aplan)
                p5.X = CSng(ix2 + WW * Math.Sin(MyPile.Angle * Math.PI / 180.0) / 2.0)
                p5.Y = CSng(iy2 + WW * Math.Cos(MyPile.Angle * Math.PI / 180.0) / 2.0 * cos_aplan)
                p3.X = CSng(ix3 - WW * Math.Sin(MyPile.Angle * Math.PI / 180.0) / 2.0)
                p3.Y = CSng(iy3 - WW * Math.Cos(MyPile.Angle * Math.PI / 180.0) / 2.0 * cos_aplan)
                p6.X = CSng(ix3 + WW * Math.Sin(MyPile.Angle * Math.PI / 180.0) / 2.0)
                p6.Y = CSng(iy3 + WW * Math.Cos(MyPile.Angle * Math.PI / 180.0) / 2.0 * cos_aplan)

                ' pRitop/pRibot are the shaft edges at LrcONLY along the axis; they later replace
                ' p2/p4 as the top of the upper shaft.
                If MyTB.HasExternalRC And MyPile.LrcONLY > 0 Then
                    Ritest = True
                    Dim ixR As Integer
                    Dim iyR As Integer
                    ixR = Xo + (((MyPile.X - MyPile.LrcONLY * Math.Cos(MyPile.Angle * Math.PI / 180.0) * cos_aplan) - xmin) * omegaX * sX)
                    iyR = Yo + ((((MyPile.Z) - MyPile.LrcONLY * Math.Sin(MyPile.Angle * Math.PI / 180.0)) - ymin) * omegaY * sY)
                    pRitop.X = CSng(ixR - WW * Math.Sin(MyPile.Angle * Math.PI / 180.0) / 2.0)
                    pRitop.Y = CSng(iyR - WW * Math.Cos(MyPile.Angle * Math.PI / 180.0) / 2.0 * cos_aplan)
                    pRibot.X = CSng(ixR + WW * Math.Sin(MyPile.Angle * Math.PI / 180.0) / 2.0)
                    pRibot.Y = CSng(iyR + WW * Math.Cos(MyPile.Angle * Math.PI / 180.0) / 2.0 * cos_aplan)
                End If

                ' The lower polygon runs from the Lfree section to the tip section.
                myGraphicsPath.AddLine(p1, p5)
                myGraphicsPath.AddLine(p5, p6)
                myGraphicsPath.AddLine(p6, p3)
                myGraphicsPath.CloseFigure()

                ' The gradient runs across the shaft width, from p1 to p5. It is kept for the
                ' upper-shaft fill at the end unless the external-pipe branch replaces it.
                MYGRAD = New Drawing2D.LinearGradientBrush(p1, p5, Color.DarkGray, Color.White)
                g.FillPath(MYGRAD, myGraphicsPath)
                g.DrawPath(Pens.DarkGray, myGraphicsPath)
                ' WW is reassigned to the casing width (pipe Dp or RC height, at least 2 pixels);
                ' the casing spans from the head to Lexternal along the axis.
                If MyTB.HasExternalPipe Or MyTB.HasExternalRC Then
                    ''''''''DRAW EXTERNAL PIPE
                    If MyTB.HasExternalPipe Then WW = Math.Max(MyTB.ExternalPipe.Dp * MyI.ConvDX * sX, 2) Else WW = Math.Max(MyTB.RC.H * MyI.ConvDX * sX, 2)


                    Dim ix4 As Integer = Xo + (((MyPile.X - MyPile.Lexternal * Math.Cos(MyPile.Angle * Math.PI / 180.0) * cos_aplan) - xmin) * omegaX * sX)
                    Dim iy4 As Integer = Yo + ((((MyPile.Z) - MyPile.Lexternal * Math.Sin(MyPile.Angle * Math.PI / 180.0)) - ymin) * omegaY * sY)

                    Dim pe1, pe2, pe3, pe4 As System.Drawing.PointF
                    pe3.X = CSng(ix - WW * Math.Sin(MyPile.Angle * Math.PI / 180.0) / 2.0)
                    pe3.Y = CSng(iy - WW * Math.Cos(MyPile.Angle * Math.PI / 180.0) / 2.0 * cos_aplan)
                    pe4.X = CSng(ix + WW * Math.Sin(MyPile.Angle * Math.PI / 180.0) / 2.0)
                    pe4.Y = CSng(iy + WW * Math.Cos(MyPile.Angle * Math.PI / 180.0) / 2.0 * cos_aplan)
                    pe1.X = CSng(ix4 - WW * Math.Sin(MyPile.Angle * Math.PI / 180.0) / 2.0)
                    pe1.Y = CSng(iy4 - WW * Math.Cos(MyPile.Angle * Math.PI / 180.0) / 2.0 * cos_aplan)
                    pe2.X = CSng(ix4 + WW * Math.Sin(MyPile.Angle * Math.PI / 180.0) / 2.0)
                    pe2.Y = CSng(iy4 + WW * Math.Cos(MyPile.Angle * Math.PI / 180.0) / 2.0 * cos_aplan)
                    ' The path is reset so that the fills below paint only the external casing.
                    myGraphicsPath.Reset()
                    myGraphicsPath.AddLine(pe3, pe1)
                    myGraphicsPath.AddLine(pe1, pe2)
                    myGraphicsPath.AddLine(pe2, pe4)
                    myGraphicsPath.CloseFigure()
                    ' A pipe is filled with a gray gradient across its width, and an RC casing
                    ' with flat gray. In the pipe case, the new gradient is also the one the upper
                    ' shaft is filled with later.
                    If MyTB.HasExternalPipe Then
                        MYGRAD.Dispose()
                        MYGRAD = New Drawing2D.LinearGradientBrush(pe1, pe2, Color.DarkGray, Color.LightGray)
                        g.FillPath(MYGRAD, myGraphicsPath)
                    Else
                        g.FillPath(Brushes.Gray, myGraphicsPath)
                    End If

                    g.DrawPath(Pens.DarkGray, myGraphicsPath)

                End If
                If MyTB.HasFins Then
                    ' A negative index means no fin configuration matches the tag, and no fins are
                    ' drawn.
                    Dim findex As Integer = PileFinConfiguration.ReturnIndexFromTag(Project3D.PileFinConfigs, MyTB.MyFin.CONFIG_TAG)
                    If findex >= 0 Then
                        Dim myfin As PileFinConfiguration = Project3D.PileFinConfigs(findex)

                        Dim MypenL As Drawing.Pen = New Drawing.Pen(Mypen.Color)
                        MypenL.Width = 1

                        ' Fins are spaced evenly around the shaft, for example NPLATES = 4 gives
                        ' DTHETA = π/2. The start angle is 2π + DTHETA plus the configured
                        ' rotation.
                        Dim DTHETA As Double = 2 * Math.PI / myfin.NPLATES
                        Dim THETA As Double = 2 * Math.PI + DTHETA + Mod_Math.RAD(MyTB.MyFin.THETA_DEG)

                        Dim Lexternal As Double = 0#
                        Dim DP As Double = 0
                        If MyTB.HasExternalPipe Or MyTB.HasExternalRC Then Lexternal = MyPile.Lexternal
                        If MyTB.HasExternalPipe Then DP = MyTB.ExternalPipe.Dp
                        If MyTB.HasExternalRC Then DP = MyTB.RC.H
                        Dim BRUSH_FIN As New Drawing.SolidBrush(Color.DarkSlateGray)
                        If ShowTransparentB Then
                            BRUSH_FIN.Color = Color.FromArgb(TranLevel, Color.DarkSlateGray)
                        End If
                        Dim PILE_BETA As Double
                        PILE_BETA = Mod_Math.RAD(Angle)
                        ' For an inclined pile with a nonzero plan angle, PILE_BETA becomes the
                        ' inclination seen in the X–Z plane, atan(sin β / (cos β·cos B)). For
                        ' example, β = 60° and B = 60° give atan(0.866/0.25) ≈ 73.9°.
                        If Math.Round(Math.Cos(PILE_BETA), 4) <> 1.0 Then
                            If AnglePlan() <> 0 Then
                                Dim a As Double = Math.Cos(PILE_BETA)
                                Dim B As Double = Mod_Math.RAD(AnglePlan)
                                Dim TANBETA As Double = a * Math.Cos(B)
                                PILE_BETA = Math.Atan(Math.Sin(PILE_BETA) / TANBETA)
                            End If
                        End If


                        ' THETA advances before each fin is generated. Since it only grows from 2π
                        ' + DTHETA + rotation, the early exit happens only when THETA_DEG is
                        ' negative enough to put THETA below π.
                        For IK As Integer = 1 To myfin.NPLATES
                            THETA += DTHETA
                            If Math.Round(THETA, 3) < Math.PI Then
                                Exit For
                            End If

                            Dim myL As List(Of MOD_RC_Slab.Node3D) = myfin.GenerateDrawNodePositionsHelicalFull(Lexternal, DP, MyI, PILE_BETA, Z, X,
                          MyTB.MyFin.LSTART, MyTB.Dp, THETA, Mod_Math.RAD(AnglePlan))
                            ' A fin is filled and outlined only when the generator returns at
                            ' least two nodes; otherwise it is skipped.
                            If myL.Count > 1 Then
                                Dim graphicsPath As Drawing2D.GraphicsPath = GenerateGraphicsPathFromNode3D(myL, Xo, Yo, MyG)
                                g.FillPath(BRUSH_FIN, graphicsPath)
                                g.DrawPath(MypenL, graphicsPath)
                                graphicsPath.Dispose()
                            End If

                        Next
                        MypenL.Dispose()
                        BRUSH_FIN.Dispose()
                    End If

                End If
                Mypen.Color = Color.LightGray
                Mypen.Width = Mypen.Width - 2
            End If

            If ShowTransparentB Then
                Mypen.Color = Color.FromArgb(TranLevel, Mypen.Color.R, Mypen.Color.G, Mypen.Color.B)
            End If
            If MyPile.IsActive(MyStage) Then
                Mypen.Color = Color.Black
            End If

            ' When stress display is on, the plate pen takes the result colour for this stage. Any
            ' exception from the results leaves the colour set above.
            Try
                If ShowStressCheckB And MyPile.IsActive(MyStage) Then
                    Mypen.Color = MyRes.SupportStressColor(MyStage, 2, ResultOptionB)
                End If

            Catch ex As Exception

            End Try
            ' Helices 0 to Nhelix − 1 are drawn from MyPile.MyPlates with the shared pen, so
            ' MyPlates needs at least Nhelix entries.
            For i = 0 To MyTB.Nhelix - 1
                MyPile.MyPlates(i).Draw(MyStage, g, MyPile, Xo, Yo, MyG, MyI, Mypen)

            Next

            ' The header plate is drawn after the helices with the same pen and the same plan
            ' cosine.
            If HasPlate Then
                DrawHeaderPlate(g, MyStage, EmbedDX, Tplate, Bplate, Xo, Yo, MyG, Mypen, MyI, cos_aplan)
            End If

            ''''SHAFT
            Mypen.Width = Math.Max(2, MyTB.Dp * MyI.ConvDX * sX)
            Mypen.Color = System.Drawing.Color.DimGray
            If MyPile.IsActive(MyStage) Then
                Mypen.Color = System.Drawing.Color.DarkGray

            End If
            If ShowTransparentB Then
                Mypen.Color = Color.FromArgb(TranLevel, Mypen.Color.R, Mypen.Color.G, Mypen.Color.B)
            End If
            ''''SHAFT
            If MyPile.IsActive(MyStage) Then
                ' The upper shaft is drawn last, over the grout, casing, fins and plates, filled
                ' with the retained gradient.
                myGraphicsPath.Reset()
                ' With an RC casing, the polygon starts at LrcONLY, so the section between the
                ' head and LrcONLY keeps the casing fill.
                If Ritest Then
                    myGraphicsPath.AddLine(pRitop, pRibot)
                    myGraphicsPath.AddLine(pRibot, p5)
                    myGraphicsPath.AddLine(p5, p1)
                    myGraphicsPath.CloseFigure()
                Else
                    myGraphicsPath.AddLine(p2, p4)
                    myGraphicsPath.AddLine(p4, p5)
                    myGraphicsPath.AddLine(p5, p1)
                    myGraphicsPath.CloseFigure()
                End If
                g.FillPath(MYGRAD, myGraphicsPath)
                g.DrawPath(Pens.DarkGray, myGraphicsPath)

            End If
            ' The label shows GEO and STR ratios rounded to 3 decimals. The envelope flags replace
            ' the stage value, and the global envelope, checked last, takes precedence.
            If MyPile.IsActive(MyStage) And ShowStressCheckB And Show_MinMax Then
                Dim SA As String = Math.Round(MyRes.StressCheckGEO(MyStage), 3)
                If Show_Envelopes Then
                    SA = Math.Round(MyRes.StressCheckMaxGEO, 3)
                End If
                If Show_GlobalEnvelopes Then
                    SA = Math.Round(MyRes.StressCheckMaxGEOGlobal, 3)
                End If
                SA = "GEO= " & SA

                Dim SB As String
                SB = Math.Round(MyRes.StressCheckSTR(MyStage), 3)
                If Show_Envelopes Then
                    SB = Math.Round(MyRes.StressCheckMaxSTR, 3)
                End If
                If Show_GlobalEnvelopes Then
                    SB = Math.Round(MyRes.StressCheckMaxSTRGlobal, 3)
                End If
                SB = "STR= " & SB

                Dim s As String = SA & vbCrLf & SB

                Dim f As Double = Math.Cos(MyPile.Angle * Math.PI / 180.0) / Math.Abs(Math.Cos(MyPile.Angle * Math.PI / 180.0))

                ' The two-line label is centred horizontally on the tip, about 60 pixels below it,
                ' measured with a 200-pixel layout width.
                x1 = ix3 - g.MeasureString(s, MyFont, 200).ToSize.Width * 0.5
                y1 = iy3 + 60 - 0.5 * g.MeasureString(s, MyFont, 200).ToSize.Height
                g.DrawString(s, MyFont, Mybrush, x1, y1)

            End If
            Mypen.Dispose()
            Mybrush.Dispose()
            myGraphicsPath.Dispose()
            ' MYGRAD is only created for an active pile, hence the check before disposing it.
            If MYGRAD IsNot Nothing Then MYGRAD.Dispose()
        End Sub

        ''' <summary>
        ''' Builds a square rectangular plate, Bplate by Bplate by Tplate, at the same embedded head
        ''' point Draw uses. Z is raised by half the converted thickness, then the plate is drawn
        ''' like a helix with the caller's pen.
        ''' </summary>
        Public Sub DrawHeaderPlate(ByRef g As System.Drawing.Graphics, ByRef MyStage As Integer, ByRef EmbedDX As Double, ByRef Tplate As Double, ByRef Bplate As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByRef MyPEN As Drawing.Pen, ByRef MyI As ProjectInformation, ByRef cos_aplan As Double)

            'PLATE
            Dim MyPl As New HelicPlatePositioned
            Dim Embed As Double = EmbedDX * MyI.ConvDX
            With MyPl
                .B = Bplate
                .D = Bplate
                .T = Tplate
                .X = MyPile.X - (Embed) * Math.Cos(MyPile.Angle * Math.PI / 180.0) * cos_aplan
                .Z = MyPile.Z + (Embed) * Math.Sin(MyPile.Angle * Math.PI / 180.0) + Tplate * MyI.ConvDX / 2
                .Y = MyPile.Y
                .IsRectangular = True
            End With
            MyPl.Draw(MyStage, g, MyPile, Xo, Yo, MyG, MyI, MyPEN)


        End Sub
        ''' <summary>
        ''' Returns the casing diameter for lengths up to Lexternal and the shaft Dp beyond it; RC
        ''' is checked after the pipe, so RC.H wins if both are set. For example, with Lexternal
        ''' 1.5, MyL 1.5 gives the casing and MyL 2 gives Dp. With no casing, or Lexternal 0, the
        ''' result is always Dp.
        ''' </summary>
        Public Function GetDrawDiameterHelicalAtLength(ByRef MyL As Double, ByRef tb As Helical_Anchor) As Double
            Dim LexternalPipe As Double = 0
            Dim DpExternalPipe As Double = 0
            If tb.HasExternalPipe Then
                LexternalPipe = MyPile.Lexternal
                DpExternalPipe = tb.ExternalPipe.Dp
            End If
            If tb.HasExternalRC Then
                LexternalPipe = MyPile.Lexternal
                DpExternalPipe = tb.RC.H
            End If
            If LexternalPipe = 0 Then
                GetDrawDiameterHelicalAtLength = tb.Dp
                Exit Function
            End If
            If MyL <= LexternalPipe Then
                GetDrawDiameterHelicalAtLength = DpExternalPipe
            Else
                GetDrawDiameterHelicalAtLength = tb.Dp
            End If

        End Function
#End Region


#Region "Stage"

        ''' <summary>
        ''' REturns the number of stages (0-->nstages)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Nstages() As Integer
            ' Returns the upper bound of the activity array, so stages 0..N give N, not the count
            ' N + 1.
            Nstages = MyPile.IsActive.GetUpperBound(0)
        End Function

        ''' <summary>
        ''' Returns if the pile is active at a given stage
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsActive(ByRef MyN) As Boolean
            IsActive = MyPile.IsActive(MyN)
        End Function
        Public Function IsHelical() As Boolean
            IsHelical = MyPile.IsHelical()
        End Function

        ''' <summary>
        ''' add a stage at the end of active array
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <remarks></remarks>
        Public Sub AddStage(ByRef MyN As Integer)
            ' The pile is updated first; a failure in MyLoads is ignored, while a failure in
            ' myLoadsTrap propagates to the caller.
            MyPile.AddStage(MyN)
            Try
                MyLoads.AddStage()
            Catch ex As Exception

            End Try
            myLoadsTrap.AddStage()
        End Sub

        ''' <summary>
        ''' Remove stage from the active stage array
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <remarks></remarks>
        Public Sub DeleteStage(ByRef MyN As Integer, ByRef nST As Integer)
            ' nST goes only to the pile; each load group deletes stage MyN inside its own guard,
            ' so a failure in one does not stop the other.
            MyPile.DeleteStage(MyN, nST)
            Try
                MyLoads.DeleteStage(MyN)
            Catch ex As Exception

            End Try
            Try
                myLoadsTrap.DeleteStage(MyN)

            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Inserts only into the two load groups, each in its own guard, with myLoadsTrap checked
        ''' for Nothing first.
        ''' </summary>
        Public Sub InsertStage(ByRef MyN As Integer)
            Try
                MyLoads.InsertStage(MyN)
            Catch ex As Exception
            End Try
            Try
                If myLoadsTrap IsNot Nothing Then myLoadsTrap.InsertStage(MyN)
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Obvious functioning
        ''' </summary>
        ''' <param name="N1"></param>
        ''' <param name="N2"></param>
        ''' <remarks></remarks>
        Public Sub CopyStage(N1 As Integer, N2 As Integer)
            ' Copies stage N1 into N2 on the pile, then on each load group; load-group failures
            ' are ignored.
            MyPile.CopyStage(N1, N2)
            Try
                MyLoads.CopyStage(N1, N2)
            Catch ex As Exception
            End Try
            Try
                If myLoadsTrap IsNot Nothing Then myLoadsTrap.CopyStage(N1, N2)
            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Copy identically all data of the current pile into P2
        ''' </summary>
        ''' <param name="P2"></param>
        ''' <remarks></remarks>
        Public Sub Copy(ByRef P2 As Pile, ByRef CheckNmin As Boolean, ByRef CopyStageStatus As Boolean)
            ' P2 is ByRef, so when it is Nothing the caller receives the new Pile. CheckNmin and
            ' CopyStageStatus are passed through to CopySupport.
            If P2 Is Nothing Then P2 = New MOD_PileClass.Pile
            MyPile.CopySupport(MyPile, P2.MyPile, CheckNmin, CopyStageStatus)

            ' P2 gets a fresh LoadGroup before CopyTo, so its previous simple loads are discarded
            ' rather than merged.
            P2.MyLoads = New LoadGroup
            MyLoads.CopyTo(P2.MyLoads)

            ' The existing trap lists on P2 are cleared and refilled in source order, so repeated
            ' copies do not accumulate entries.
            P2.myLoadsTrap.myLoads.Clear()
            P2.myLoadsTrap.Combinations.Clear()
            For I As Integer = 0 To myLoadsTrap.myLoads.Count - 1
                P2.myLoadsTrap.myLoads.Add(myLoadsTrap.myLoads(I).copyme)
            Next
            For I As Integer = 0 To myLoadsTrap.Combinations.Count - 1
                P2.myLoadsTrap.Combinations.Add(myLoadsTrap.Combinations(I).copyme)
            Next

        End Sub


#End Region


#Region "MODIFY PARAMETERS"



        ''' <summary>
        ''' Modify ALL data from new unit
        ''' Require the previous unit (U0)
        ''' </summary>
        ''' <param name="Utemp"></param>
        ''' <param name="DoRound"></param>
        ''' <remarks></remarks>
        Public Sub ModifyUnits(ByRef Utemp As UnitConversion, ByRef DoRound As Boolean, Optional ByRef DS As DesignSection = Nothing)
            ' The pile and both load groups are converted with the same Utemp and rounding flag.
            MyPile.ModifyUnits(Utemp, DoRound)
            MyLoads.ModifyUnits(Utemp, DoRound)
            myLoadsTrap.ModifyUnits(Utemp, DoRound)
        End Sub
        Public Function nPlates() As Integer
            ' Non-helical piles return −1. Helical piles return the upper bound of the anchor's
            ' MyPlates, plus one when the anchor has an external RC; for example, bounds 0..3 give
            ' 3, or 4 with RC.
            If MyPile.IsHelical() Then
                If HelicalAnchors(MyPile.Index).HasExternalRC Then
                    nPlates = HelicalAnchors(MyPile.Index).MyPlates.GetUpperBound(0) + 1
                Else
                    nPlates = HelicalAnchors(MyPile.Index).MyPlates.GetUpperBound(0)
                End If
            Else
                nPlates = -1
            End If
        End Function
        Public Sub Redim_ResultsNstages(ByRef nStages As Integer, ByRef RedimPreserve As Boolean)
            ' The plate count comes from the anchor currently selected by MyPile.Index, so the
            ' result arrays are sized to that anchor at the time of the call.
            MyRes.Redim_ResultsNstages(nStages, RedimPreserve, nPlates)
        End Sub
#End Region

    End Class
#End Region


End Module
