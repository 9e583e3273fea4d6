' Draws a hydraulic strut in 2D, either in elevation (DrawStrut2D) or in plan (DrawStrut2D_PLAN),
' as a chain of pieces laid end to end along one direction. Each drawing method moves a start
' cursor forward from the first end through the connector, an optional jack unit and the left
' transitions. It moves an end cursor backward from the second end through the end connector and
' the right transitions, then fills the remaining gap with the main strut section. Connectors come
' from DrawConnector2D (interleaved stacked plates) or DrawConnector2D_Normal (two hinged outlines
' with a pin). Both map model coordinates to pixels as Xo + (x − Xmin)·ScaleX and Yo + (Ymax −
' z)·ScaleY, so larger z is drawn higher on screen.
Imports System.Drawing.Drawing2D

Partial Module MOD_HydraulicStruts
    Partial Public Class HydraulicStrut
        Public Sub DrawStrut2D(ByRef g As Graphics, ByRef X1 As Double, ByRef Z1 As Double, ByRef X2 As Double, ByRef Z2 As Double, ByRef OptShowENDconnector As Boolean,
                               Xo As Integer, Yo As Integer, ByRef MyG As GraphSetting, MyI As ProjectInformation, ByRef ShowTransparentB As Boolean,
                               ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font,
                               ByRef MySP As Support, ByRef MyN As Integer, ByRef OptShowConnectorNormal As Boolean, ByRef MyGRP As GraphicsPath)

            Dim MyC As Color = MainStrutSection.MyColor
            ' TranLevel becomes the alpha channel of the section colour.
            If ShowTransparentB = True Then
                MyC = Color.FromArgb(TranLevel, MyC.R, MyC.G, MyC.B)
            End If
            ' The stress colour replaces the colour outright, so any transparency set just above
            ' is lost when both options are on.
            If ShowStressCheckB = True Then
                MyC = DrawDeepEX2D.SupportStressColor(MySP, MyN, 0, ResultOptionB)
            End If
            Dim MyBR As New SolidBrush(MyC)
            Dim MyPEN As New Pen(Color.Black, 1)
            ' phi is used everywhere below as the direction from (X1, Z1) toward (X2, Z2): each
            ' cursor step adds cos(phi) and sin(phi) times a length.
            Dim phi = FindAnglefromX(X2, Z2, X1, Z1)
            Dim d As Double = Math.Sqrt((X2 - X1) ^ 2 + (Z2 - Z1) ^ 2)
            Dim tG0, tG1 As Double
            Dim tn As Integer = 1
            tG0 = 0
            tG1 = Math.PI
            Dim Xstart, Zstart, Xend, Zend As Double
            ' This start cursor, one full Lconnect along the strut, is kept only by the
            ' straight-connector branch; the normal branch recomputes it.
            Xstart = X1 + Math.Cos(phi) * Lconnect
            Zstart = Z1 + Math.Sin(phi) * Lconnect
            If OptShowConnectorNormal = False Then
                ' Lconnect * 0.1 is passed as the plate thickness, which DrawConnector2D turns
                ' into pixels.
                DrawConnector2D(g, X1, Z1, Xstart,
                                Xo, Yo, MyG, MyC, Lconnect * 0.1, MyPEN, MyBR)
                If StartPlate.UsePlate = True Then
                    DrawStrutConnector(g, X1, Z1, StartPlate, MyG, Xo, Yo, MyI, False, tn, phi, MyGRP, MyPEN, MyBR, 0, 0)
                End If
            Else
                ' tG0 turns the start connector's base to face the other end horizontally: 0 when
                ' the strut heads right, PI when it heads left; tG1 below is the opposite for the
                ' end connector.
                If Math.Cos(phi) < 0 Then
                    tG0 = Math.PI
                End If
                Xstart = X1 + Math.Cos(tG0) * Lconnect * 0.5
                Zstart = Z1
                If Math.Cos(phi) < 0 Then
                    tG1 = 0
                End If
                Xend = X2
                Zend = Z2
                If OptShowENDconnector = True Then
                    Xend = X2 + Math.Cos(tG1) * Lconnect * 0.5
                    Xend += -Math.Cos(phi) * Lconnect * 0.5
                End If
                DrawConnector2D_Normal(g, X1, Z1, Xo, Yo, MyG, MyC, Lconnect * 0.1, MyPEN, MyBR, tG0, phi, MyGRP)
                If StartPlate.UsePlate = True Then
                    DrawStrutConnector(g, X1, Z1, StartPlate, MyG, Xo, Yo, MyI, False, tn, tG0, MyGRP, MyPEN, MyBR, 0, 0)
                End If
                ' sin(tG0) is zero for 0 and PI, so Zstart stays at Z1. The cursor then moves
                ' another half Lconnect along phi. Example: phi = 0, X1 = 0, Lconnect = 1 gives
                ' Xstart = 0.5 + 0.5 = 1.
                Zstart = Z1 + Math.Sin(tG0) * Lconnect * 0.5
                Xstart += Math.Cos(phi) * Lconnect * 0.5
                Zstart += Math.Sin(phi) * Lconnect * 0.5
            End If
            Dim l As Double

            ' The jack takes the fixed LHydraulicUnit length, and the start cursor moves past it
            ' so the next piece starts at its far end.
            If UseJack = True Then
                l = LHydraulicUnit
                DrawHydraulicSection2D(g, Xstart, Zstart, tn, phi, MyG, Xo, Yo, MyPEN, MyBR, MyI, MyGRP, l)
                Xstart += LHydraulicUnit * Math.Cos(phi)
                Zstart += LHydraulicUnit * Math.Sin(phi)
            End If

            ' Transitions with L of zero or less are neither drawn nor counted in the cursor.
            If LeftTransitions.Count <> 0 Then
                For ct = 0 To LeftTransitions.Count - 1
                    If LeftTransitions(ct).L > 0 Then
                        DrawTransition2D(g, LeftTransitions(ct), Xstart, Zstart, tn, phi,
                                         MyG, Xo, Yo, MyPEN, MyBR, MyI, False, MyGRP)
                        Xstart += LeftTransitions(ct).L * Math.Cos(phi)
                        Zstart += LeftTransitions(ct).L * Math.Sin(phi)
                    End If
                Next
            End If
            Dim tG1r As Double
            ' tG1r points from the end back toward the start, so the right transitions are drawn
            ' backward from the end cursor.
            tG1r = phi + Math.PI
            If OptShowENDconnector = True Then
                ' Straight end connector: it spans one full Lconnect back from (X2, Z2), mirroring
                ' the start side.
                Xend = X2 - Math.Cos(phi) * Lconnect
                Zend = Z2 - Math.Sin(phi) * Lconnect
                If OptShowConnectorNormal = False Then
                    DrawConnector2D(g, X2, Z2, Xend, Xo, Yo, MyG, MyC, Lconnect * 0.1, MyPEN, MyBR)
                    If EndPlate.UsePlate = True Then
                        DrawStrutConnector(g, X2, Z2, EndPlate, MyG, Xo, Yo, MyI, False, tn, phi + Math.PI, MyGRP, MyPEN, MyBR, 0, 0)
                    End If
                Else
                    Dim XX, ZZ As Double
                    ZZ = Z2
                    ' ZZ sets the end connector's height from Z1 and the strut slope, not from Z2.
                    ' Example: phi = 0 gives XX = X1 + 0.5·Lconnect and ZZ = Z1.
                    XX = X1 + Math.Cos(tG0) * Lconnect * 0.5 / Math.Abs(Math.Cos(phi))
                    ZZ = Z1 + (X2 - XX) * Math.Tan(phi) + 0.5 * Math.Abs(Math.Sin(phi)) * Lconnect
                    DrawConnector2D_Normal(g, X2, ZZ, Xo, Yo, MyG, MyC, Lconnect * 0.1, MyPEN, MyBR, tG1, phi + Math.PI, MyGRP)
                    ' For phi = 0 and Lconnect = 1, Xend = X2 − 0.5 − 0.5 = X2 − 1, matching the
                    ' start side's one-unit offset.
                    Xend = X2 - Math.Cos(phi) * Lconnect * 0.5 - Math.Cos(phi) * Lconnect * 0.5 / Math.Abs(Math.Cos(phi))
                    Zend = ZZ - Math.Sin(phi) * Lconnect * 0.5
                    If EndPlate.UsePlate = True Then
                        DrawStrutConnector(g, X2, ZZ, EndPlate, MyG, Xo, Yo, MyI, False, tn, tG1, MyGRP, MyPEN, MyBR, 0, 0)
                    End If
                End If
            Else
                ' Without an end connector, the end cursor starts at the raw end point.
                Xend = X2
                Zend = Z2
            End If
            If RightTransitions.Count <> 0 Then
                For ct = 0 To RightTransitions.Count - 1
                    If RightTransitions(ct).L > 0 Then
                        DrawTransition2D(g, RightTransitions(ct), Xend, Zend, tn, tG1r,
                                         MyG, Xo, Yo, MyPEN, MyBR, MyI, False, MyGRP)
                        ' Each right transition pulls the end cursor back toward the start by its
                        ' length.
                        Xend += -RightTransitions(ct).L * Math.Cos(phi)
                        Zend += -RightTransitions(ct).L * Math.Sin(phi)
                    End If
                Next
            End If
            Dim LL As Double
            ' LL is the gap between the two cursors. Example: X1 = 0, X2 = 10, Lconnect = 1, both
            ' normal connectors, no jack or transitions gives Xstart = 1, Xend = 9, LL = 8. LL is
            ' a distance and is never negative, so if the pieces overrun, the section is still
            ' drawn forward from the start cursor.
            LL = Math.Sqrt((Xstart - Xend) ^ 2 + (Zstart - Zend) ^ 2)
            If OptShowConnectorNormal = False Then
                DrawStrutSection(g, Xstart, Zstart, LL, tn, phi, MyG, Xo, Yo, MyPEN, MyBR, MyI, False, MyGRP)
            Else
                DrawStrutSection(g, Xstart, Zstart, LL, tn, phi, MyG, Xo, Yo, MyPEN, MyBR, MyI, False, MyGRP)
            End If
            ' The pen and brush are created per call and released here.
            MyBR.Dispose()
            MyPEN.Dispose()

        End Sub

        Public Sub DrawStrut2D_PLAN(ByRef g As Graphics, ByRef X1 As Double, ByRef Y1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef OptShowENDconnector As Boolean, ByRef AngRadStart As Double, ByRef AngRadEnd As Double,
                                    Xo As Integer, Yo As Integer, ByRef MyG As GraphSetting, MyI As ProjectInformation, ByRef MyC As Color, ByRef MyGRP As GraphicsPath, ByRef S3D As Strut3DD)
            ' MyGRP is ByRef, so a path created here reaches the caller. Reset leaves only this
            ' strut's outlines in it.
            If MyGRP Is Nothing Then MyGRP = New GraphicsPath
            MyGRP.Reset()
            Dim MyBR As New SolidBrush(MyC)
            Dim MyPEN As New Pen(Color.Black, 1)
            Dim tn As Integer = 1
            Dim Xstart, Ystart, Xend, Yend As Double
            ' The start point is pushed half Lconnect along AngRadStart, which is the connector
            ' base direction supplied by the caller.
            Xstart = X1 + Math.Cos(AngRadStart) * Lconnect * 0.5
            Ystart = Y1 + Math.Sin(AngRadStart) * Lconnect * 0.5
            Xend = X2
            Yend = Y2
            If OptShowENDconnector = True Then
                Xend = X2 + Math.Cos(AngRadEnd) * Lconnect * 0.5
                Yend = Y2 + Math.Sin(AngRadEnd) * Lconnect * 0.5
            End If
            ' phi is taken between the offset points rather than the raw ends, so the strut aligns
            ' with the connector pins.
            Dim phi = FindAnglefromX(Xend, Yend, Xstart, Ystart)

            DrawConnector2D_Normal(g, X1, Y1, Xo, Yo, MyG, MyC, Lconnect * 0.1, MyPEN, MyBR, AngRadStart, phi, MyGRP)
            Xstart += Math.Cos(phi) * Lconnect * 0.5
            Ystart += Math.Sin(phi) * Lconnect * 0.5
            Dim l As Double
            If UseJack = True Then
                l = LHydraulicUnit
                ' When the 3D strut lists more than one hydraulic component, the first component's
                ' length overrides LHydraulicUnit.
                If S3D.HYDcomponents.Count > 1 Then
                    l = S3D.HYDcomponents(0).Length
                End If
                DrawHydraulicSection2D(g, Xstart, Ystart, tn, phi, MyG, Xo, Yo, MyPEN, MyBR, MyI, MyGRP, l)
                Xstart += l * Math.Cos(phi)
                Ystart += l * Math.Sin(phi)
            End If
            If LeftTransitions.Count <> 0 Then
                For ct = 0 To LeftTransitions.Count - 1
                    If LeftTransitions(ct).L > 0 Then
                        DrawTransition2D(g, LeftTransitions(ct), Xstart, Ystart, tn, phi, MyG, Xo, Yo, MyPEN, MyBR, MyI, True, MyGRP)
                        Xstart += LeftTransitions(ct).L * Math.Cos(phi)
                        Ystart += LeftTransitions(ct).L * Math.Sin(phi)
                    End If
                Next
            End If
            Dim tG1r As Double
            tG1r = phi + Math.PI
            If OptShowENDconnector = True Then
                ' The end connector's base follows AngRadEnd, and its arm points back along tG1r
                ' toward the start.
                DrawConnector2D_Normal(g, X2, Y2, Xo, Yo, MyG, MyC, Lconnect * 0.1, MyPEN, MyBR, AngRadEnd, tG1r, MyGRP)
                Xend = X2 + Math.Cos(AngRadEnd) * Lconnect * 0.5
                Yend = Y2 + Math.Sin(AngRadEnd) * Lconnect * 0.5
                ' The end cursor finishes half Lconnect along the base direction plus half
                ' Lconnect back along the strut, mirroring the start side.
                Xend += Math.Cos(tG1r) * Lconnect * 0.5
                Yend += Math.Sin(tG1r) * Lconnect * 0.5
            Else
                Xend = X2
                Yend = Y2
            End If

            If RightTransitions.Count <> 0 Then
                For ct = 0 To RightTransitions.Count - 1
                    If RightTransitions(ct).L > 0 Then
                        DrawTransition2D(g, RightTransitions(ct), Xend, Yend, tn, tG1r, MyG, Xo, Yo, MyPEN, MyBR, MyI, True, MyGRP)
                        Xend += -RightTransitions(ct).L * Math.Cos(phi)
                        Yend += -RightTransitions(ct).L * Math.Sin(phi)
                    End If
                Next
            End If

            Dim LL As Double
            ' With zero or one component, a single section fills the gap between the cursors.
            If S3D.HYDcomponents.Count <= 1 Then
                LL = Math.Sqrt((Xstart - Xend) ^ 2 + (Ystart - Yend) ^ 2)
                DrawStrutSection(g, Xstart, Ystart, LL, tn, phi, MyG, Xo, Yo, MyPEN, MyBR, MyI, True, MyGRP)
            Else
                Dim XX0 = Xstart
                Dim YY0 = Ystart
                Dim tempL As Double
                ' Components from index 1 onward are laid back to back from the jack end. Only
                ' those of Type 0 are drawn and advance the position, and their own lengths are
                ' used, so the end cursor plays no part in this branch.
                For ct = 1 To S3D.HYDcomponents.Count - 1
                    If S3D.HYDcomponents(ct).Type = 0 Then
                        tempL = S3D.HYDcomponents(ct).Length
                        DrawStrutSection(g, XX0, YY0, tempL, tn, phi, MyG, Xo, Yo, MyPEN, MyBR, MyI, True, MyGRP)
                        XX0 += S3D.HYDcomponents(ct).Length * Math.Cos(phi)
                        YY0 += S3D.HYDcomponents(ct).Length * Math.Sin(phi)
                    End If
                Next
            End If
            MyBR.Dispose()
            MyPEN.Dispose()

        End Sub


        Public Sub DrawConnector2D(ByRef g As Graphics, ByRef X1 As Double, ByRef Z1 As Double, ByRef X2 As Double,
                       Xo As Integer, Yo As Integer, ByRef MyG As GraphSetting, ByRef Fcolor As Color, ByRef T As Double,
                       ByRef MyPEN As Pen, ByRef MyBR As Brush)

            ' Plate thickness in pixels, at least 1 so thin plates stay visible.
            Dim wi As Integer = Math.Max(T * MyG.ScaleY, 1)
            Dim wios = 0.4
            ' Zero plate counts are replaced by 3 start plates and 2 strut plates. The defaults
            ' are written back into the connector fields, so they persist after this call.
            If StartConnector.Npl_Start = 0 Or StartConnector.Npl_Strut = 0 Then
                StartConnector.Npl_Strut = 2
                StartConnector.Npl_Start = 3
            End If
            If EndConnector.Npl_Start = 0 Or EndConnector.Npl_Strut = 0 Then
                EndConnector.Npl_Strut = 2
                EndConnector.Npl_Start = 3
            End If

            ' YMid1 is the screen row of Z1. Plates are laid out only horizontally from X1 toward
            ' X2, so Z2 is not used.
            Dim YMid1 As Double = Yo + (MyG.Ymax - Z1) * MyG.ScaleY
            Dim YMid2 As Integer


            Dim delZ As Double

            Dim ys As Integer
            Dim xs As Integer
            Dim ws As Integer
            ' delZ centres a stack of n plates spaced 2·wi apart on YMid1. For n = 3, delZ = 2.5,
            ' giving plates at −2.5, −0.5 and +1.5 wi, covering −2.5 to +2.5 wi.
            delZ = (StartConnector.Npl_Start * 2 - 1) / 2
            ys = YMid1 - delZ * wi
            ' Each plate is 0.7 of the connector's pixel span long (0.5 + 0.4/2), and at least 0.7
            ' pixel.
            ws = Math.Max(Math.Abs(X2 - X1) * MyG.ScaleX, 1) * (0.5 + wios / 2)
            xs = Xo + (X1 - MyG.Xmin) * MyG.ScaleX
            ' When the connector runs leftward, the plate is shifted so it extends from X1 toward
            ' X2.
            If X2 < X1 Then
                xs = xs - ws
            End If

            For lbl = 1 To StartConnector.Npl_Start

                g.FillRectangle(MyBR, xs, ys, ws, wi)
                g.DrawRectangle(MyPEN, xs, ys, ws, wi)
                ys = ys + 2 * wi
            Next
            ' The second stack covers 0.3 to 1.0 of the span from X1, so the two stacks overlap
            ' between 0.3 and 0.7.
            xs = Xo + ((X1 + (X2 - X1) * (0.5 - wios / 2)) - MyG.Xmin) * MyG.ScaleX
            If X2 < X1 Then
                xs = Xo + (X2 - MyG.Xmin) * MyG.ScaleX
            End If
            ' For 2 strut plates, delZ = 1.5 puts them at −1.5 and +0.5 wi, exactly in the gaps
            ' between the 3 start plates, so the stacks interleave like hinge fingers.
            delZ = (EndConnector.Npl_Strut * 2 - 1) / 2
            YMid2 = YMid1 - delZ * wi

            For lbl = 1 To EndConnector.Npl_Strut

                g.FillRectangle(MyBR, xs, YMid2, ws, wi)
                g.DrawRectangle(MyPEN, xs, YMid2, ws, wi)
                YMid2 = YMid2 + 2 * wi
            Next

        End Sub

        Public Sub DrawConnector2D_Normal(ByRef g As Graphics, ByRef X1 As Double, ByRef Z1 As Double,
                                 Xo As Integer, Yo As Integer, ByRef MyG As GraphSetting, ByRef Fcolor As Color, ByRef T As Double,
                                 ByRef MyPEN As Pen, ByRef MyBR As Brush,
                                  ByRef AngBaseRad As Double, ByRef AngleRad As Double, ByRef MyGRP As GraphicsPath)
            Dim recC As New GraphicsPath
            Dim wi As Integer = Math.Max(T * MyG.ScaleY, 1)
            Dim wios As Double

            Dim L As Double

            L = Lconnect
            wios = 0.4

            Dim X(6), Z(6) As Double
            Dim xg, yg As Double


            ' The base outline is built around (X1, Z1) facing +X: full height Lconnect at X1,
            ' then tapering from 0.3·Lconnect to a 0.4·Lconnect-high tip at 0.7·Lconnect.
            X(0) = X1
            X(1) = X1
            X(2) = X1 + Lconnect * (0.5 - wios / 2)
            X(3) = X(2) + Lconnect * wios
            X(4) = X(3)
            X(5) = X(2)
            X(6) = X(0)
            Z(0) = Z1
            Z(1) = Z1 - L * 0.5
            Z(2) = Z(1)
            Z(3) = Z1 - 0.5 * wios * L
            Z(4) = Z1 + 0.5 * wios * L
            Z(5) = Z1 + L * 0.5
            Z(6) = Z(5)
            ' At a zero angle the outline stays as built. Otherwise it is passed with (X1, Z1) as
            ' the pivot argument.
            If AngBaseRad <> 0 Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngBaseRad)

            ' The pin centre is half Lconnect along the base's axis, so it turns together with the
            ' base.
            xg = X1 + Lconnect * 0.5
            yg = Z1
            Dim xpx(X.GetUpperBound(0)) As PointF
            For lbl = 0 To xpx.GetUpperBound(0)
                xpx(lbl).X = Xo + (X(lbl) - MyG.Xmin) * MyG.ScaleX
                xpx(lbl).Y = Yo + (MyG.Ymax - Z(lbl)) * MyG.ScaleY
            Next

            recC.AddPolygon(xpx)
            If AngBaseRad <> 0 Then Rotate_Coordinates(xg, yg, X1, Z1, AngBaseRad)
            Dim xc, yc As Double
            xc = xg
            yc = yg
            Dim recC2 As New GraphicsPath

            ' The arm outline mirrors the base: its full-height side sits half Lconnect beyond the
            ' pin, and its narrow tip reaches 0.2·Lconnect behind the pin, overlapping the base
            ' tip.
            X(0) = xg + Lconnect * 0.5
            X(1) = X(0)
            X(2) = X(0) - Lconnect * (0.5 - wios / 2)
            X(3) = X(2) - Lconnect * wios
            X(4) = X(3)
            X(5) = X(2)
            X(6) = X(0)
            Z(0) = yg
            Z(1) = yg - L * 0.5
            Z(2) = Z(1)
            Z(3) = yg - 0.5 * wios * L
            Z(4) = yg + 0.5 * wios * L
            Z(5) = yg + L * 0.5
            Z(6) = Z(5)
            ' The arm is turned about the pin by AngleRad, so it follows the strut direction while
            ' the base keeps AngBaseRad.
            If AngleRad <> 0 Then Rotate_CoordinatesMult(X, Z, xg, yg, AngleRad)
            Dim xpx2(X.GetUpperBound(0)) As PointF
            For lbl = 0 To xpx.GetUpperBound(0)
                xpx2(lbl).X = Xo + (X(lbl) - MyG.Xmin) * MyG.ScaleX
                xpx2(lbl).Y = Yo + (MyG.Ymax - Z(lbl)) * MyG.ScaleY
            Next

            recC2.AddPolygon(xpx2)
            ' The arm is painted first and the base over it. The pin comes last so it stays on top
            ' of both.
            g.FillPath(MyBR, recC2)
            g.DrawPath(MyPEN, recC2)
            g.FillPath(MyBR, recC)
            g.DrawPath(MyPEN, recC)
            Dim xss, yss As Integer
            ' The pin ellipse is 0.2·Lconnect across, and its corner is offset by half that size
            ' so it is centred on the pin.
            xss = Xo + (xc - MyG.Xmin) * MyG.ScaleX - Lconnect * wios * 0.25 * MyG.ScaleX
            yss = Yo + (MyG.Ymax - yc) * MyG.ScaleY - Lconnect * wios * 0.25 * MyG.ScaleY

            Dim ws As Integer = Lconnect * wios * 0.5 * MyG.ScaleX
            Dim ws2 As Integer = Lconnect * wios * 0.5 * MyG.ScaleY
            g.FillEllipse(Brushes.DarkGray, xss, yss, ws, ws2)
            g.DrawEllipse(Pens.Black, xss, yss, ws, ws2)
            ' Both outlines are appended as connected figures to the caller's path before the
            ' temporary paths are disposed.
            MyGRP.AddPath(recC, True)
            MyGRP.AddPath(recC2, True)
            recC.Dispose()
            recC2.Dispose()
        End Sub

    End Class

End Module
