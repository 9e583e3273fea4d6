' Draws a concrete section rotated by a reference angle, with its rebars, prestressing bars, steel
' beams and shear bars, and adds dimension lines, a plastic-point marker and stress colouring. The
' "Full" routines draw the concrete outline first and then draw each kind of reinforcement around
' the same pixel origin. Two placement styles exist. One maps model coordinates through a
' GraphSetting or ProjectInformation window (Xmin/Ymax or Left/Top and a scale). The other draws
' around a given pixel point. The SetBackColors routines write MyBackColor values that the drawing
' routines use when OptShowStress is True, so they must run before a stress view is drawn.
Option Strict Off
Option Explicit On
Imports System.Drawing.Drawing2D
Partial Module MOD_ConcreteDetailSection


    Partial Public Class ConcreteDetailedSection

        'Grafico

        Public Sub DrawRotatedPlanFull(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double,
                                   ByRef ConvDX As Double, ByRef AngRADref As Double, ByRef MyG As GraphSetting, ByRef Xref As Double, ByRef Yref As Double, ByRef MyC1 As MOD_ConcreteSections.ConcreteSection)


            ' GRP is passed ByRef, so if it is Nothing, DrawRotatedPlan creates a path and stores
            ' it back in this field.
            Call DrawRotatedPlan(g, Xo, Yo, SCL, ConvDX, AngRADref, MyG, Xref, Yref, GRP)
            ' Maps the model reference point to pixels. Example: Xo=50, Xref=2, Xmin=-1, ScaleX=10
            ' gives XP=80; with Yo=40, Ymax=5, Yref=2, YP=70. Y is measured down from Ymax, and
            ' both axes use ScaleX.
            Dim XP As Integer = CDbl(Xo) + (Xref - MyG.Xmin) * MyG.ScaleX
            Dim YP As Integer = CDbl(Yo) + (MyG.Ymax - Yref) * MyG.ScaleX

            Dim MyColorBar As Color = Color.Black
            ' GFRP reinforcement is drawn in dark green and steel in black; this colour is used
            ' only when stress colouring is off.
            If MyC1.UseGFRP = True Then
                MyColorBar = Color.DarkGreen
            End If
            ' The rebar scale combines pixels per model unit with the unit conversion, because
            ' rebar positions are multiplied by ConvDX before scaling.
            Dim SCLR As Double = MyG.ScaleX * ConvDX

            Call DrawPositionedRebarsRotated(g, MyRB, False, XP, YP, SCLR, SCLR, AngRADref, MyColorBar)
            Call DrawPositionedSteelBeamsRotated(g, MyC1.SteelBMS, False, XP, YP, SCLR, SCLR, AngRADref, MOD_3D_Project.Project3D.GeneralInfo)
            ' Prestressing bars are drawn with the complementary angle (pi/2 minus the reference
            ' angle) instead of the reference angle itself, and are always violet.
            Call DrawPositionedRebarsRotated(g, MyRBprestress, False, XP, YP, SCLR, SCLR, (Math.PI / 2 - AngRADref), Color.DarkViolet)

        End Sub


        Public Sub DrawRotatedPlanFullAtPoint(ByRef g As Graphics, ByRef X1 As Integer, ByRef Y1 As Integer, ByRef SCLP As Double, ByRef ConvDX As Double, ByRef AngRADref As Double, ByRef SCLR As Double, ByRef MyC1 As MOD_ConcreteSections.ConcreteSection)

            ' Same sequence as DrawRotatedPlanFull but anchored at the pixel point X1,Y1. SCLP
            ' scales positions and SCLR scales bar sizes, and both come from the caller.
            Call DrawRotatedPlanAtPoint(g, X1, Y1, SCLP, ConvDX, AngRADref)

            Dim MyColorBar As Color = Color.Black
            If MyC1.UseGFRP = True Then
                MyColorBar = Color.DarkGreen
            End If
            Call DrawPositionedRebarsRotated(g, MyRB, False, X1, Y1, SCLP, SCLR, AngRADref, MyColorBar)
            Call DrawPositionedSteelBeamsRotated(g, MyC1.SteelBMS, False, X1, Y1, SCLP, SCLR, AngRADref, MOD_3D_Project.Project3D.GeneralInfo)
            Call DrawPositionedRebarsRotated(g, MyRBprestress, False, X1, Y1, SCLP, SCLR, (Math.PI / 2 - AngRADref), Color.DarkViolet)
            'DISEGNA EVENTUALE ARMATURA VERTICALE
            For Each V In MyRV
                ' Vertical (shear) reinforcement from MyRV is drawn only in this at-point variant,
                ' after the other reinforcement.
                Call DrawShearRebarAtRefPoint(g, V, False, X1, Y1, SCLP, SCLR, AngRADref)
            Next

        End Sub

        Public Sub DrawRotatedPlan(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef ConvDX As Double, ByRef AngRADref As Double, ByRef MyG As GraphSetting, ByRef Xref As Double, ByRef Yref As Double, ByRef GRPD As GraphicsPath)

            ' The vertices of outline polygon 1 are collected as clones into a new polygon, and
            ' the rotation is applied to that polygon instead of to MyPoly.
            Dim mypol As New sPolygonCl
            ' GRPD is ByRef, so a path created here replaces the caller's Nothing.
            If GRPD Is Nothing Then GRPD = New GraphicsPath
            For i = 0 To MyPoly.polygons(1).vertex.Count - 1
                Dim p As New sNodeCl
                mypol.vertex.Add(MyPoly.polygons(1).vertex(i).clone)
            Next
            mypol.rotate(AngRADref)

            ' Type 10 gets a brown fill and every other section type gets light gray; the outline
            ' pen and the draw call are the same in both branches.
            If Type = 10 Then
                mypol.MyBackColor = Color.SaddleBrown
                mypol.sDrawPolygonCustomScale(Pens.Black, g, Xo, Yo, SCL, MyG, GRPD, Xref, Yref, ConvDX)
            Else
                mypol.MyBackColor = Color.LightGray
                mypol.sDrawPolygonCustomScale(Pens.Black, g, Xo, Yo, SCL, MyG, GRPD, Xref, Yref, ConvDX)

            End If


        End Sub
        Public Sub DrawRotatedPlanAtPoint(ByRef g As Graphics, ByRef X1 As Integer, ByRef Y1 As Integer, ByRef SCL As Double, ByRef ConvDX As Double, ByRef AngRADref As Double)
            Dim mypol As New sPolygonCl
            ' The path is local and is disposed after drawing, so unlike DrawRotatedPlan nothing
            ' keeps the outline geometry for later hit-testing.
            Dim GRPD As New GraphicsPath
            For i = 0 To MyPoly.polygons(1).vertex.Count - 1
                Dim p As New sNodeCl
                mypol.vertex.Add(MyPoly.polygons(1).vertex(i).clone)
            Next
            mypol.rotate(AngRADref)

            If Type = 10 Then
                mypol.MyBackColor = Color.SaddleBrown
                mypol.sDrawPolygonCustomScaleAtReferencePoint(Pens.Black, g, X1, Y1, SCL, GRPD, ConvDX)
            Else
                mypol.MyBackColor = Color.LightGray
                mypol.sDrawPolygonCustomScaleAtReferencePoint(Pens.Black, g, X1, Y1, SCL, GRPD, ConvDX)

            End If
            GRPD.Dispose()


        End Sub


        ''' <summary>
        ''' Places one rebar at its model position converted with GeneralInfo.ConvDX. The overload
        ''' below does the same with a caller-supplied ProjectInformation.
        ''' </summary>
        Public Sub DrawPositionedRebarRotated(ByRef g As Graphics,
                                       ByRef R As MOD_ConcreteDetailSection.RebarPositioned, ByRef OptShowStress As Boolean,
                                       ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef SCLR As Double,
                                       ByRef AngRadRef As Double, ByRef BaseColor As Color)

            ' The rebar's own path is created on first use so that Draw_Rebar has a path to write
            ' into.
            If R.GRP Is Nothing Then R.GRP = New Drawing2D.GraphicsPath

            Dim X1 As Double = R.X * GeneralInfo.ConvDX
            Dim Y1 As Double = R.Y * GeneralInfo.ConvDX
            Dim Xr As Double = 0
            Dim Yr As Double = 0

            ' The drawn position uses X1 and Y1 as they stand after this call. Both are scaled by
            ' SCL and added to the origin without flipping Y.
            Call Rotate_Coordinates(X1, Y1, Xr, Yr, AngRadRef)
            ' With stress display off, every bar uses the caller's colour. With it on, each bar
            ' uses the MyBackColor set by SetBackColorsToRebars.
            If OptShowStress = False Then
                Call Draw_Rebar(g, R.RB, (Xo + X1 * SCL), (Yo + Y1 * SCL), SCLR, BaseColor, R.GRP)
            Else
                Call Draw_Rebar(g, R.RB, (Xo + X1 * SCL), (Yo + Y1 * SCL), SCLR, R.MyBackColor, R.GRP)
            End If

        End Sub


        Public Sub DrawPositionedRebarRotated(ByRef g As Graphics,
                                       ByRef R As MOD_ConcreteDetailSection.RebarPositioned, ByRef OptShowStress As Boolean,
                                       ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double,
                                       ByRef SCLR As Double, ByRef AngRadRef As Double, ByRef BaseColor As Color, ByRef MyI As ProjectInformation)
            If R.GRP Is Nothing Then R.GRP = New Drawing2D.GraphicsPath

            Dim X1 As Double = R.X * MyI.ConvDX
            Dim Y1 As Double = R.Y * MyI.ConvDX
            Dim Xr As Double = 0
            Dim Yr As Double = 0

            Call Rotate_Coordinates(X1, Y1, Xr, Yr, AngRadRef)
            If OptShowStress = False Then
                Call Draw_Rebar(g, R.RB, (Xo + X1 * SCL), (Yo + Y1 * SCL), SCLR, BaseColor, R.GRP)
            Else
                Call Draw_Rebar(g, R.RB, (Xo + X1 * SCL), (Yo + Y1 * SCL), SCLR, R.MyBackColor, R.GRP)
            End If

        End Sub
        Public Sub DrawPositionedRebarsRotated(ByRef g As Graphics, ByRef R() As MOD_ConcreteDetailSection.RebarPositioned,
                                        ByRef OptShowStress As Boolean, ByRef Xo As Integer, ByRef Yo As Integer,
                                        ByRef SCL As Double, ByRef SCLR As Double, ByRef AngRadRef As Double, ByRef BaseColor As Color, ByRef MyI As ProjectInformation)

            ' A Nothing array (no bars of this kind) is skipped quietly. A non-empty array is
            ' walked from index 0 to its upper bound.
            If R Is Nothing Then Exit Sub
            For i = 0 To R.GetUpperBound(0)
                Call DrawPositionedRebarRotated(g, R(i), OptShowStress, Xo, Yo, SCL, SCLR, AngRadRef, BaseColor, MyI)
            Next
        End Sub

        Public Sub DrawPositionedRebarsRotated(ByRef g As Graphics, ByRef R() As MOD_ConcreteDetailSection.RebarPositioned, ByRef OptShowStress As Boolean, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef SCLR As Double, ByRef AngRadRef As Double, ByRef BaseColor As Color)

            If R Is Nothing Then Exit Sub
            For i = 0 To R.GetUpperBound(0)
                Call DrawPositionedRebarRotated(g, R(i), OptShowStress, Xo, Yo, SCL, SCLR, AngRadRef, BaseColor)
            Next
        End Sub
        Public Sub DrawPositionedSteelBeamsRotated(ByRef g As Graphics, ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef R As List(Of MOD_ConcreteSections.PositionedSteelBeam),
            ByRef OptShowStress As Boolean, ByRef Xo As Integer, ByRef Yo As Integer,
           ByRef SCL As Double, ByRef SCLR As Double, ByRef AngRadRef As Double, ByRef MyI As ProjectInformation)

            ' Every beam in the list is drawn with stress display off, whatever OptShowStress
            ' says.
            If R Is Nothing Then Exit Sub
            For i = 0 To R.Count - 1
                Call DrawPositionedSteelBeamRotated(g, C, R(i), False, Xo, Yo, SCL, SCLR, AngRadRef, MyI)
            Next
        End Sub


        Public Sub DrawPositionedSteelBeamRotated(ByRef g As Graphics,
                                              ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef R As MOD_ConcreteSections.PositionedSteelBeam, ByRef OptShowStress As Boolean,
                                              ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef SCLR As Double, ByRef AngRadRef As Double, ByRef MyI As ProjectInformation) 'VERSION GRAFICA
            ' Each beam is drawn at the origin pixel with its own rotation plus the section's
            ' reference angle, scaled by SCLR, in black.
            Call MOD_SteelBeams.Draw_SteelBeamSection(R.BM, R.BM.Rotation + AngRadRef, g, SCLR, Xo, Yo, Color.Black, Nothing, False, 0, False, Color.Black, Nothing)

        End Sub

        ''' <summary>
        ''' Overload without a concrete section; Nothing is passed in its place. This is the
        ''' overload the Full routines call.
        ''' </summary>
        Public Sub DrawPositionedSteelBeamsRotated(ByRef g As Graphics, ByRef R As List(Of MOD_ConcreteSections.PositionedSteelBeam),
            ByRef OptShowStress As Boolean, ByRef Xo As Integer, ByRef Yo As Integer,
           ByRef SCL As Double, ByRef SCLR As Double, ByRef AngRadRef As Double, ByRef MyI As ProjectInformation)

            If R Is Nothing Then Exit Sub
            For i = 0 To R.Count - 1
                Call DrawPositionedSteelBeamRotated(g, Nothing, R(i), False, Xo, Yo, SCL, SCLR, AngRadRef, MyI)
            Next
        End Sub

        ''' <summary>
        ''' Draws the plastic point marker at PL, taken directly as pixel coordinates: a yellow disc
        ''' of radius 5 with two opposite quarters filled in Fcolor, and a cross whose arms reach
        ''' twice the radius.
        ''' </summary>
        Public Sub DrawPlasticPointAndAxis(ByRef g As Graphics, ByRef Fcolor As Color)

            Dim PB_R As Single = 5
            Dim PBr As Integer = PB_R
            Dim bbr As New SolidBrush(Fcolor)
            Dim X1 As Single = PL.x
            Dim Y1 As Single = PL.y
            g.FillEllipse(Brushes.Yellow, X1 - PBr, Y1 - PBr, 2 * PBr, 2 * PBr)
            ' GDI+ pie angles run clockwise from the positive x axis. The 0-90 and 180-270 sectors
            ' are therefore diagonally opposite quadrants, which gives the two-tone marker.
            g.FillPie(bbr, X1 - PBr, Y1 - PBr, 2 * PBr, 2 * PBr, 0, 90) 'ROSSO
            g.FillPie(bbr, X1 - PBr, Y1 - PBr, 2 * PBr, 2 * PBr, 180, 90) 'ROSSO

            Dim pn As New Pen(Fcolor)
            g.DrawLine(pn, X1, Y1 - 2 * PB_R, X1, Y1 + 2 * PB_R)
            g.DrawLine(pn, X1 - 2 * PB_R, Y1, X1 + 2 * PB_R, Y1)
            pn.Dispose()
            bbr.Dispose()

        End Sub
        ''' <summary>
        ''' Same marker with radius 10, but PL is in model units and is mapped to pixels through
        ''' Left/Top and SCL, with Y measured down from Top.
        ''' </summary>
        Public Sub DrawPlasticPointAndAxis(ByRef g As Graphics, ByRef Fcolor As Color, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef MyG As ProjectInformation)

            Dim PB_R As Single = 10
            Dim PBr As Integer = PB_R
            Dim bbr As New SolidBrush(Fcolor)


            Dim X1 As Single = Xo + (PL.x - MyG.Left) * SCL
            Dim Y1 As Single = Yo + (MyG.Top - PL.y) * SCL
            g.FillEllipse(Brushes.Yellow, X1 - PBr, Y1 - PBr, 2 * PBr, 2 * PBr)
            g.FillPie(bbr, X1 - PBr, Y1 - PBr, 2 * PBr, 2 * PBr, 0, 90) 'ROSSO
            g.FillPie(bbr, X1 - PBr, Y1 - PBr, 2 * PBr, 2 * PBr, 180, 90) 'ROSSO

            Dim pn As New Pen(Fcolor)
            g.DrawLine(pn, X1, Y1 - 2 * PB_R, X1, Y1 + 2 * PB_R)
            g.DrawLine(pn, X1 - 2 * PB_R, Y1, X1 + 2 * PB_R, Y1)
            pn.Dispose()
            bbr.Dispose()


        End Sub
        ''' <summary>
        ''' Writes dimension labels for the section outline, chosen by Type. Values come from
        ''' polygon 1 vertex coordinates, rounded to 3 decimals and followed by the unit text. Types
        ''' not listed below get no dimensions.
        ''' </summary>
        Public Sub DrawDimensions(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef MyG As ProjectInformation)

            'effetua le quotature della sezione generica
            Dim Mysize As Integer = 8
            Dim MyF1 As New Font("Arial", Mysize) 'carattere delle labels
            Dim MYSTR As String

            Dim A As Double
            ' CDX is fixed at 1, so labels show model values unchanged in the units named by
            ' UnitD.
            Dim CDX As Double = 1
            Dim UnitD As String
            UnitD = GeneralInfo.UnitD
            Dim P1 As New sNodeCl
            Dim P2 As New sNodeCl

            Select Case Type
                Case 0  'RECTANGULAR

                ' Width is the x distance between vertices 1 and 2. Example: x values 0 and 30
                ' give "B= 30" followed by UnitD. Height uses the y distance between vertices 2
                ' and 3.
                MYSTR = "B= " & Math.Round(System.Math.Abs(MyPoly.polygons(1).vertex(2).x - MyPoly.polygons(1).vertex(1).x) * CDX, 3) & " " & UnitD
                DrawDimension(g, MyPoly.polygons(1).vertex(1), MyPoly.polygons(1).vertex(2), Mysize, -2 * Mysize, MYSTR, Color.Black, MyF1, Xo, Yo, SCL, MyG)

                MYSTR = "H= " & Math.Round(Math.Abs(MyPoly.polygons(1).vertex(2).y - MyPoly.polygons(1).vertex(3).y) * CDX, 3) & " " & UnitD
                DrawDimension(g, MyPoly.polygons(1).vertex(2), MyPoly.polygons(1).vertex(3), Mysize, 0 - Mysize, MYSTR, Color.Black, MyF1, Xo, Yo, SCL, MyG)

                Case 4, 7, 8  'circular
                P1 = MyPoly.armax(MyPoly.polygons(1).vertex)
                P2 = MyPoly.armin(MyPoly.polygons(1).vertex)
                ' The diameter is the x span between the two nodes returned for the vertex list.
                A = P1.x - P2.x
                MYSTR = "D= " & Math.Round(Math.Abs(A * CDX), 3) & " " & UnitD

                ' Aligning P2 to P1's height makes the diameter dimension horizontal.
                P2.y = P1.y
                DrawDimension(g, P2, P1, Mysize, -2 * Mysize, MYSTR, Color.Black, MyF1, Xo, Yo, SCL, MyG)

                Case 1 'Tbeam

                MYSTR = "Bf= " & Math.Round(Math.Abs(MyPoly.polygons(1).vertex(2).x - MyPoly.polygons(1).vertex(1).x) * CDX, 3) & " " & UnitD
                DrawDimension(g, MyPoly.polygons(1).vertex(1), MyPoly.polygons(1).vertex(2), Mysize, -2 * Mysize, MYSTR, Color.Black, MyF1, Xo, Yo, SCL, MyG)

                MYSTR = "Tf= " & Math.Round(Math.Abs(MyPoly.polygons(1).vertex(2).y - MyPoly.polygons(1).vertex(3).y) * CDX, 3) & " " & UnitD
                DrawDimension(g, MyPoly.polygons(1).vertex(2), MyPoly.polygons(1).vertex(3), Mysize, 0 - Mysize, MYSTR, Color.Black, MyF1, Xo, Yo, SCL, MyG)

                MYSTR = "Bw= " & Math.Round(Math.Abs(MyPoly.polygons(1).vertex(5).x - MyPoly.polygons(1).vertex(6).x) * CDX, 3) & " " & UnitD
                DrawDimension(g, MyPoly.polygons(1).vertex(5), MyPoly.polygons(1).vertex(6), Mysize, -3 * Mysize, MYSTR, Color.Black, MyF1, Xo, Yo, SCL, MyG)

                ' P2 is a helper point with vertex 1's x and vertex 6's y, so the overall height
                ' is dimensioned vertically along the x of vertex 1.
                P2.y = MyPoly.polygons(1).vertex(6).y
                P2.x = MyPoly.polygons(1).vertex(1).x
                MYSTR = "H= " & Math.Round(Math.Abs(MyPoly.polygons(1).vertex(1).y - MyPoly.polygons(1).vertex(6).y) * CDX, 3) & " " & UnitD
                DrawDimension(g, P2, MyPoly.polygons(1).vertex(1), Mysize, 0 - Mysize, MYSTR, Color.Black, MyF1, Xo, Yo, SCL, MyG)


            ' Same four dimensions as the T-beam, but with different offsets and endpoint order
            ' for the flange, web and height lines.
            Case 2    'I BEAM BUILT

                MYSTR = "Bf= " & Math.Round(System.Math.Abs(MyPoly.polygons(1).vertex(2).x - MyPoly.polygons(1).vertex(1).x) * CDX, 3) & " " & UnitD
                DrawDimension(g, MyPoly.polygons(1).vertex(1), MyPoly.polygons(1).vertex(2), Mysize, 2 * Mysize, MYSTR, Color.Black, MyF1, Xo, Yo, SCL, MyG)

                MYSTR = "Tf= " & Math.Round(Math.Abs(MyPoly.polygons(1).vertex(2).y - MyPoly.polygons(1).vertex(3).y) * CDX, 3) & " " & UnitD
                DrawDimension(g, MyPoly.polygons(1).vertex(3), MyPoly.polygons(1).vertex(2), Mysize, 0 - Mysize, MYSTR, Color.Black, MyF1, Xo, Yo, SCL, MyG)

                MYSTR = "Bw= " & Math.Round(Math.Abs(MyPoly.polygons(1).vertex(5).x - MyPoly.polygons(1).vertex(6).x) * CDX, 3) & " " & UnitD
                DrawDimension(g, MyPoly.polygons(1).vertex(6), MyPoly.polygons(1).vertex(5), Mysize, 0 - Mysize, MYSTR, Color.Black, MyF1, Xo, Yo, SCL, MyG)


                P2.y = MyPoly.polygons(1).vertex(6).y
                P2.x = MyPoly.polygons(1).vertex(1).x
                MYSTR = "H= " & Math.Round(Math.Abs(MyPoly.polygons(1).vertex(1).y - MyPoly.polygons(1).vertex(6).y) * CDX, 3) & " " & UnitD
                DrawDimension(g, MyPoly.polygons(1).vertex(1), P2, Mysize, 0 - Mysize, MYSTR, Color.Black, MyF1, Xo, Yo, SCL, MyG)

            Case 3  'I BEAM welded

                MYSTR = "Bf= " & Math.Round(Math.Abs(MyPoly.polygons(1).vertex(2).x - MyPoly.polygons(1).vertex(1).x) * CDX, 3) & " " & UnitD
                DrawDimension(g, MyPoly.polygons(1).vertex(1), MyPoly.polygons(1).vertex(2), Mysize, -2 * Mysize, MYSTR, Color.Black, MyF1, Xo, Yo, SCL, MyG)

                MYSTR = "Tf= " & Math.Round(Math.Abs(MyPoly.polygons(1).vertex(2).y - MyPoly.polygons(1).vertex(3).y) * CDX, 3) & " " & UnitD
                DrawDimension(g, MyPoly.polygons(1).vertex(2), MyPoly.polygons(1).vertex(3), Mysize, 0 - Mysize, MYSTR, Color.Black, MyF1, Xo, Yo, SCL, MyG)

                MYSTR = "Bw= " & Math.Round(Math.Abs(MyPoly.polygons(1).vertex(5).x - MyPoly.polygons(1).vertex(6).x) * CDX, 3) & " " & UnitD
                DrawDimension(g, MyPoly.polygons(1).vertex(6), MyPoly.polygons(1).vertex(5), Mysize, Mysize, MYSTR, Color.Black, MyF1, Xo, Yo, SCL, MyG)

                P2.y = MyPoly.polygons(1).vertex(6).y
                P2.x = MyPoly.polygons(1).vertex(1).x
                MYSTR = "H= " & Math.Round(Math.Abs(MyPoly.polygons(1).vertex(1).y - MyPoly.polygons(1).vertex(6).y) * CDX, 3) & " " & UnitD
                DrawDimension(g, P2, MyPoly.polygons(1).vertex(1), Mysize, 0 - Mysize, MYSTR, Color.Black, MyF1, Xo, Yo, SCL, MyG)

            End Select
            ' The label font is created per call, so it is disposed here once all dimensions are
            ' drawn.
            MyF1.Dispose()

        End Sub
        ''' <summary>
        ''' Colours stressed slices relative to the largest absolute slice stress, using four
        ''' colours from light gray through blue and green to red. Slices with zero or positive
        ''' stress are then reset to light gray, so only negative stresses show colour.
        ''' </summary>
        Public Sub SetBackColorsToSlices()
            Dim MyColors(3) As Color
            Dim MaxV As Double
            Dim R As Double

            ' The loop starts at index 1, so slicedPolygons(0) is never read or coloured.
            For i = 1 To MyPoly.slicedPolygons.Count - 1
                MaxV = Math.Max(Math.Abs(MyPoly.slicedPolygons(i).ResultS.stress), MaxV)
            Next

            ' If every stress is zero, no colours change and the slices keep their earlier
            ' colours.
            If MaxV = 0 Then Exit Sub

            MyColors(0) = Color.LightGray
            MyColors(1) = Color.Blue
            MyColors(2) = Color.Green
            MyColors(3) = Color.Red
            For i = 1 To MyPoly.slicedPolygons.Count - 1
                ' R is the slice's share of the peak. Example: stresses -10, -5 and 3 give
                ' MaxV=10; the -5 slice gets R=0.5, and the 3 slice is then forced to gray.
                R = Math.Abs(MyPoly.slicedPolygons(i).ResultS.stress / MaxV)
                MyPoly.slicedPolygons(i).MyBackColor = interpolatedColor(R, MyColors)
                If MyPoly.slicedPolygons(i).ResultS.stress >= 0 Then
                    MyPoly.slicedPolygons(i).MyBackColor = MyColors(0)
                End If
            Next

        End Sub
        ''' <summary>
        ''' Spreads rebar stresses s over a yellow-black-violet scale between the lowest and highest
        ''' values. Both limits start at 0, so the range always includes zero.
        ''' </summary>
        Public Sub SetBackColorsToRebars()
            Dim MyColors(2) As Color
            Dim MaxV As Double
            Dim minv As Double
            Dim R As Double
            If MyRB IsNot Nothing Then
                For i = 0 To MyRB.GetUpperBound(0)
                    MaxV = Math.Max(MyRB(i).s, MaxV)
                    minv = Math.Min(MyRB(i).s, minv)
                Next
                MyColors(0) = Color.Yellow
                MyColors(1) = Color.Black
                MyColors(2) = Color.Violet
                ' Example: s values 100 and 200 give minv=0, MaxV=200 and DV=200, so the 100 bar
                ' gets R=0.5. When every s is 0, DV is 0 and all bars become black.
                Dim DV As Double = MaxV - minv

                For i = 0 To MyRB.GetUpperBound(0)
                    If DV <> 0 Then
                        R = Math.Abs((MyRB(i).s - minv) / DV)
                        MyRB(i).MyBackColor = interpolatedColor(R, MyColors)
                    Else
                        MyRB(i).MyBackColor = MyColors(1)
                    End If
                Next


            End If

        End Sub

        ''' <summary>
        ''' Traces a shear rebar's polyline through its POS points, mapped to pixels with Left/Top
        ''' and SCL and Y flipped, then closes it and strokes it in dark gray.
        ''' </summary>
        Public Sub DrawShearRebar(ByRef g As Graphics, ByRef R As MOD_ConcreteDetailSection.RebarShear, ByRef OptShowStress As Boolean, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef SCLR As Double, ByRef MyG As ProjectInformation)

            If R.GRP Is Nothing Then R.GRP = New Drawing2D.GraphicsPath
            ' The stored path is cleared first so a redraw does not add a second copy of the loop.
            R.GRP.Reset()
            Dim I As Integer = R.POS.GetUpperBound(0)
            Dim i0 As Integer
            ' i0 starts at its default of 0, so the first point is the start of the path. Later
            ' points each add a segment from the previous pixel point, and positions are rounded
            ' to whole pixels.
            Dim X0 As Integer = Xo + (R.POS(i0).x - MyG.Left) * SCL
            Dim Y0 As Integer = Yo + (MyG.Top - R.POS(i0).y) * SCL
            Dim X1, Y1 As Integer
            Dim ppn As Pen
            For i0 = 1 To I
                X1 = Xo + (R.POS(i0).x - MyG.Left) * SCL
                Y1 = Yo + (MyG.Top - R.POS(i0).y) * SCL

                R.GRP.AddLine(X0, Y0, X1, Y1)
                X0 = X1
                Y0 = Y1
            Next
            R.GRP.CloseFigure()
            ppn = New Pen(Color.DarkGray)
            ' Pen width follows the bar diameter at the rebar scale but is never thinner than one
            ' pixel.
            ppn.Width = Math.Max(CDbl(1), R.RB.D * SCLR)
            g.DrawPath(ppn, R.GRP)
            ppn.Dispose()

        End Sub

    End Class

End Module
