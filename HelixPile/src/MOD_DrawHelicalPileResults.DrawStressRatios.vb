' Draws helical pile results onto a GDI+ Graphics surface. The routines cover synthetic moment and
' shear sample data, wave and current lateral load profiles, axial reaction arrows for each pile,
' stress-ratio colour bands along the shaft, and a text block of GEO and STR checks. Model
' coordinates become screen coordinates through the GraphSetting's Xmin, Ymax, ScaleX and ScaleY,
' with screen Y measured down from Ymax. The module flags Show_MinMax, Show_Envelopes and
' Show_GlobalEnvelopes, and the GeneralInfo unit and rounding settings, decide what gets drawn and
' how labels read.
Imports System.Math
Imports HelixPile.MOD_Sequence
Imports HelixPile.MODgraphs
Imports HelixPile.ModMain


Partial Module MOD_DrawHelicalPileResults

    Partial Public Class DrawHelicalPileResults

        ''' <summary>
        ''' Fills PYpileRES with synthetic values. Moment runs through one full sine period of
        ''' amplitude 40 across the index range, shear falls linearly from U/2 to -U/2, and DX falls
        ''' from 2 to 0, where U is the upper bound. For example, with U = 4 and I = 1: M =
        ''' 40·sin(π/2) = 40, V = 1 and DX = 1.5. With a single element (U = 0), the divisions
        ''' become 0/0, so moment and DX come out as NaN.
        ''' </summary>
        Public Shared Sub PassSampleDataToMomentShearDX(ByRef W As MOD_HelicalPileResults.StressPoint)

            For I As Integer = 0 To W.PYpileRES.GetUpperBound(0)
                W.PYpileRES(I).MTOP_XX = 40 * Math.Sin(I / W.PYpileRES.GetUpperBound(0) * 2 * Math.PI)
                ' Top and bottom values are made identical, so each element plots as a constant
                ' value.
                W.PYpileRES(I).MBOT_XX = W.PYpileRES(I).MTOP_XX
                W.PYpileRES(I).VTOP_XX = (W.PYpileRES.GetUpperBound(0) / 2 - I)
                W.PYpileRES(I).VBOT_XX = W.PYpileRES(I).VTOP_XX
                W.PYpileRES(I).DX = 2 - 2 * I / W.PYpileRES.GetUpperBound(0)
            Next

        End Sub

        ''' <summary>
        ''' Builds the two offset arrays from the wave velocities and hands them to
        ''' Draw_Along_Points. OptAxisType 0 takes the X component, 1 takes Y, and 2 takes the
        ''' resultant magnitude; for example, X = 3 and Y = 4 give 5. Any other OptAxisType leaves
        ''' both arrays at zero. X1 and X2 always hold the same values.
        ''' </summary>
        Public Shared Sub Draw_Pile_LateralWaveLoads(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As MOD_HelicalPileResults.StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)


            ' Any runtime error, such as arrays of different lengths, jumps to err_ and leaves
            ' silently, so nothing is drawn after the failure point.
            On Error GoTo err_

            Dim j As Integer, X1() As Double, X2() As Double

            ' The array length comes from uWaveX, so uWaveY must have at least as many elements.
            ReDim X1(W.uWaveX.GetUpperBound(0))
            ReDim X2(W.uWaveX.GetUpperBound(0))

            Select Case OptAxisType
                Case 0
                    For j = 0 To W.uWaveX.GetUpperBound(0)
                        X1(j) = W.uWaveX(j)
                        X2(j) = W.uWaveX(j)
                    Next
                Case 1
                    For j = 0 To W.uWaveX.GetUpperBound(0)
                        X1(j) = W.uWaveY(j)
                        X2(j) = W.uWaveY(j)
                    Next
                Case 2
                    For j = 0 To W.uWaveX.GetUpperBound(0)
                        X1(j) = Sqrt(W.uWaveX(j) ^ 2 + W.uWaveY(j) ^ 2)
                        X2(j) = X1(j)
                    Next
            End Select


            ' The label unit is force per length, built from the project's force and length units.
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush,
                              Pens.Black, Offset, X1, X2,
                              GeneralInfo.RoundF, Project3D.GeneralInfo.UnitF & "/" & Project3D.GeneralInfo.UnitL, False, True)


err_:
        End Sub

        ''' <summary>
        ''' Same pattern as the wave routine but reads the current-flow arrays uFlowX and uFlowY.
        ''' Option 2 again draws the resultant magnitude.
        ''' </summary>
        Public Shared Sub Draw_Pile_LateralFlowLoads(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As MOD_HelicalPileResults.StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)


            On Error GoTo err_

            Dim j As Integer, X1() As Double, X2() As Double

            ' The length is still taken from uWaveX, so uFlowX and uFlowY must have at least that
            ' many elements. Otherwise the error handler ends the routine without drawing.
            ReDim X1(W.uWaveX.GetUpperBound(0))
            ReDim X2(W.uWaveX.GetUpperBound(0))

            Select Case OptAxisType
                Case 0
                    For j = 0 To W.uWaveX.GetUpperBound(0)
                        X1(j) = W.uFlowX(j)
                        X2(j) = W.uFlowX(j)
                    Next
                Case 1
                    For j = 0 To W.uWaveX.GetUpperBound(0)
                        X1(j) = W.uFlowY(j)
                        X2(j) = W.uFlowY(j)
                    Next
                Case 2
                    For j = 0 To W.uWaveX.GetUpperBound(0)
                        X1(j) = Sqrt(W.uFlowX(j) ^ 2 + W.uFlowY(j) ^ 2)
                        X2(j) = X1(j)
                    Next
            End Select


            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush,
                              Pens.Black, Offset, X1, X2,
                              GeneralInfo.RoundF, Project3D.GeneralInfo.UnitF & "/" & Project3D.GeneralInfo.UnitL, False, True)


err_:
        End Sub

        '// <summary⁄>
        '// Routine Name:   DrawAxialLoadReaction
        '// </summary⁄>
        Public Shared Sub DrawAxialLoadReaction(ByRef g As Graphics,
                              ByRef MyN As Integer,
                              ByRef MyG As GraphSetting,
                              ByRef MyXo As Integer,
                              ByRef MyYo As Integer,
                              ByRef R As Footing,
                              ByRef SCCLOAD As Double,
                              ByRef yMIN3D As Double,
                              ByRef yMAX3D As Double)


            With R
                ' Returns before the pen is created, so an empty footing allocates nothing.
                If R.Piles.Count = 0 Then Exit Sub
                Dim MyXrx As Double
                Dim MyYry As Double
                Dim PFRefz As Double
                Dim PFRefx As Double
                Dim Angle As Double
                Dim i As Integer, LLo As Double
                Dim MyP = New Pen(Color.DarkGreen, 2)
                ' axial pile reaction
                Angle = 0
                LLo = 0

                For i = 0 To R.Piles.Count - 1
                    ' Only piles whose Y lies within the inclusive range yMIN3D..yMAX3D are drawn,
                    ' which gives a slice of the 3D layout.
                    If R.Piles(i).MyPile.MyPile.Y >= yMIN3D And R.Piles(i).MyPile.MyPile.Y <= yMAX3D Then

                        ' Screen X is measured from Xmin, and screen Y from Ymax downward, so a
                        ' larger Z appears higher on the drawing.
                        MyXrx = MyXo + (R.Piles(i).MyPile.MyPile.X - MyG.Xmin) * MyG.ScaleX
                        MyYry = MyYo + (MyG.Ymax - R.Piles(i).MyPile.MyPile.Z) * MyG.ScaleY
                        ' The arrow length is the compression force scaled by SCCLOAD; the tension
                        ' branch below may replace it.
                        PFRefx = R.Piles(i).MyPile.MyRes.Fx(MyN) * SCCLOAD

                        ' Col Ang.
                        Angle = RAD(R.Piles(i).MyPile.MyPile.Angle)
                        ' Combines the batter angle with the plan angle as acos(cos(a)·cos(plan)).
                        ' For example, a = 30° with plan 0° stays 30°, while plan 90° gives
                        ' acos(0) = 90°.
                        Angle = ACos(Cos(Angle) * Cos(RAD(R.Piles(i).MyPile.MyPile.AnglePlan)))
                        Dim Fs As String
                        Dim sin1 As Double = Sin(Angle)
                        ' The sine is kept before this step because Atan only returns values
                        ' between -90° and 90°. Scaling the tangent by ScaleY/ScaleX corrects the
                        ' angle for unequal axis scales. Where the sign of the sine flips, π
                        ' restores the original half-plane. For example, with equal scales, 120°
                        ' gives tan = -1.732 and Atan returns -60°; the sine is then negative but
                        ' sin1 is positive, so 180° is added and 120° is recovered.
                        Angle = Atan(Tan(Angle) * MyG.ScaleY / MyG.ScaleX)
                        If Sin(Angle) < 0 And sin1 > 0 Then Angle = Angle + PI
                        ' Tension is drawn instead of compression when its magnitude exceeds Fx.
                        ' For example, Fx = 50 and FxTension = -80 gives -80 < -50, so the arrow
                        ' is reversed by π and labelled 80.
                        If R.Piles(i).MyPile.MyRes.FxTension(MyN) < -R.Piles(i).MyPile.MyRes.Fx(MyN) Then
                            PFRefx = Abs(R.Piles(i).MyPile.MyRes.FxTension(MyN) * SCCLOAD)
                            Angle = Angle + PI
                            Fs = Math.Round(Abs(R.Piles(i).MyPile.MyRes.FxTension(MyN)), Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitF
                        Else
                            Fs = Math.Round(R.Piles(i).MyPile.MyRes.Fx(MyN), Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitF
                        End If
                        DrawLeaderTo(g, MyXrx, MyYry, PFRefx, Angle, 10, 0, Fs, MyP, MyFontSmall, 0)


                    End If
                Next
                ' The pen is released once, after all piles have been drawn.
                MyP.Dispose()
            End With

        End Sub
        '// <summary⁄>
        '// Routine Name:  Draw_StressRatioOnPile
        '// </summary⁄>
        Public Shared Sub Draw_StressRatioOnPile(ByRef g As Graphics,
                                                       ByVal MyN As Integer,
                                                       ByRef MySP As Helical_Pile,
                                                       ByRef RES As HelicalPileResults,
                                                       ByVal MyG As GraphSetting,
                                                       ByVal Xo As Double,
                                                       ByVal Yo As Double,
                                                       ByRef MyFont As Font)


            ' Paints the shaft as one filled quadrilateral per segment between stress points J and
            ' J+1, coloured by the bending stress ratio. An optional label shows the largest
            ' ratio. Nothing is painted unless MyG.ReverseY is true, but both brushes are still
            ' disposed at the end.
            Dim zi As Double, Xi As Double, Yi As Integer
            Dim MyBrush = New SolidBrush(Color.Black)

            Dim SCLX As Double = MyG.ScaleX
            Dim SCLY As Double = MyG.ScaleY


            Dim J As Integer
            Dim brSTR = New SolidBrush(Color.Blue)
            Dim TorsionIndex As Double
            If MyG.ReverseY Then

                Dim D As Double = RES.StressPoints(MyN).D_Shaft(0)
                Dim x(3) As Double
                Dim Y(3) As Double
                ' The tilt is measured from vertical (Angle - 90) and then projected through the
                ' plan angle with asin(sin·cos(plan)). For example, Angle 90° gives no rotation.
                ' Angle 60° with plan 0° gives -30°, and with plan 90° gives 0°.
                Dim AngleRA As Double = MySP.Angle - 90
                Dim Angle As Double
                Angle = RAD(AngleRA)
                Angle = Asin(Sin(Angle) * Cos(RAD(MySP.AnglePlan)))
                Dim X1 As Integer = CInt(Xo + (RES.StressPoints(MyN).X(0) - MyG.Xmin) * SCLX)
                Dim DPP As Double
                DPP = GeneralInfo.ConvDX
                ' The loop stops one point short because each band also reads point J+1.
                For J = 0 To RES.StressPoints(MyN).Z.GetUpperBound(0) - 1

                    ' The corner order is top-left, top-right, bottom-right, bottom-left, all
                    ' centred on X(J). The band tapers when the two diameters differ. For example,
                    ' X = 0, D = 0.3 at both ends and ConvDX = 1 give x = -0.15, 0.15, 0.15,
                    ' -0.15.
                    x(0) = RES.StressPoints(MyN).X(J) - RES.StressPoints(MyN).D_Shaft(J) * DPP / 2
                    x(1) = RES.StressPoints(MyN).X(J) + RES.StressPoints(MyN).D_Shaft(J) * DPP / 2
                    x(2) = RES.StressPoints(MyN).X(J) + RES.StressPoints(MyN).D_Shaft(J + 1) * DPP / 2
                    x(3) = RES.StressPoints(MyN).X(J) - RES.StressPoints(MyN).D_Shaft(J + 1) * DPP / 2
                    Y(0) = RES.StressPoints(MyN).Z(J)
                    Y(1) = Y(0)
                    Y(2) = RES.StressPoints(MyN).Z(J + 1)
                    Y(3) = Y(2)

                    If Angle <> 0 Then
                        ' Each band is rotated about its own top point, so successive bands pivot
                        ' separately.
                        Rotate_CoordinatesMult(x, Y, RES.StressPoints(MyN).X(J), RES.StressPoints(MyN).Z(J), Angle)
                    End If

                    Try
                        ' Rounding to one decimal makes the colour change in steps of 0.1. Any
                        ' exception while reading or mapping the ratio paints the band red.
                        zi = Round(RES.StressPoints(MyN).PYpileRES(J).StressCheck, 1)
                        brSTR.Color = interpolatedColor(zi)
                    Catch ex As Exception
                        brSTR.Color = Color.Red
                    End Try

                    DrawFillPath(g, x, Y, MyG, Xo, Yo, brSTR)


                Next
                ' Scans every point, including the last one, for the largest positive ratio. If
                ' none exceeds 0, zi stays at Z(0), Xi stays at 0, and the label reads 0. The
                ' label sits 5 px right of and above the unrotated right edge of the shaft.
                If Show_MinMax Then
                    ' to show the max value
                    zi = RES.StressPoints(MyN).Z(0)
                    Dim maxV As Double = 0.0

                    For J = 0 To RES.StressPoints(MyN).Z.GetUpperBound(0)
                        If RES.StressPoints(MyN).PYpileRES(J).StressCheck > maxV Then
                            zi = RES.StressPoints(MyN).Z(J)
                            Xi = RES.StressPoints(MyN).X(J) + RES.StressPoints(MyN).D_Shaft(J) * DPP / 2.0F
                            maxV = RES.StressPoints(MyN).PYpileRES(J).StressCheck
                        End If
                    Next

                    Yi = CInt(Yo + (MyG.Ymax - zi) * SCLY - 5)
                    X1 = CInt(Xo + (Xi - MyG.Xmin) * SCLX + 5)

                    ' The rounded number is converted implicitly to text for DrawString.
                    g.DrawString(Math.Round(maxV, 3), MyFont, MyBrush, X1, Yi)
                End If

            End If
            MyBrush.Dispose()
            brSTR.Dispose()

        End Sub
        '// <summary⁄>
        '// Routine Name:  Draw_StressRatioOnPileShear
        '// </summary⁄>
        Public Shared Sub Draw_StressRatioOnPileShear(ByRef g As Graphics,
                                                       ByVal MyN As Integer,
                                                       ByRef MySP As Helical_Pile,
                                                       ByRef RES As HelicalPileResults,
                                                       ByVal MyG As GraphSetting,
                                                       ByVal Xo As Double,
                                                       ByVal Yo As Double,
                                                       ByRef MyFont As Font)


            ' Same banding and maximum-label logic as the bending routine, but driven by the shear
            ' ratio StressCheckV.
            Dim zi As Double, Xi As Double, Yi As Integer
            Dim MyBrush = New SolidBrush(Color.Black)

            Dim SCLX As Double = MyG.ScaleX
            Dim SCLY As Double = MyG.ScaleY


            Dim J As Integer
            Dim brSTR = New SolidBrush(Color.Blue)
            Dim TorsionIndex As Double
            If MyG.ReverseY Then

                Dim D As Double = RES.StressPoints(MyN).D_Shaft(0)
                Dim x(3) As Double
                Dim Y(3) As Double
                Dim AngleRA As Double = MySP.Angle - 90
                Dim Angle As Double
                ' As in the bending plot, this tilt is projected through the plan angle.
                Angle = RAD(AngleRA)
                Angle = Asin(Sin(Angle) * Cos(RAD(MySP.AnglePlan)))

                Dim X1 As Integer = CInt(Xo + (RES.StressPoints(MyN).X(0) - MyG.Xmin) * SCLX)
                Dim DPP As Double
                DPP = GeneralInfo.ConvDX
                For J = 0 To RES.StressPoints(MyN).Z.GetUpperBound(0) - 1

                    x(0) = RES.StressPoints(MyN).X(J) - RES.StressPoints(MyN).D_Shaft(J) * DPP / 2
                    x(1) = RES.StressPoints(MyN).X(J) + RES.StressPoints(MyN).D_Shaft(J) * DPP / 2
                    x(2) = RES.StressPoints(MyN).X(J) + RES.StressPoints(MyN).D_Shaft(J + 1) * DPP / 2
                    x(3) = RES.StressPoints(MyN).X(J) - RES.StressPoints(MyN).D_Shaft(J + 1) * DPP / 2
                    Y(0) = RES.StressPoints(MyN).Z(J)
                    Y(1) = Y(0)
                    Y(2) = RES.StressPoints(MyN).Z(J + 1)
                    Y(3) = Y(2)

                    If Angle <> 0 Then
                        Rotate_CoordinatesMult(x, Y, RES.StressPoints(MyN).X(J), RES.StressPoints(MyN).Z(J), Angle)
                    End If

                    Try
                        ' Shear bands use the same 0.1 colour steps and the same red fallback on
                        ' error.
                        zi = Round(RES.StressPoints(MyN).PYpileRES(J).StressCheckV, 1)
                        brSTR.Color = interpolatedColor(zi)
                    Catch ex As Exception
                        brSTR.Color = Color.Red
                    End Try

                    DrawFillPath(g, x, Y, MyG, Xo, Yo, brSTR)


                Next
                If Show_MinMax Then
                    ' to show the max value
                    zi = RES.StressPoints(MyN).Z(0)
                    Dim maxV As Double = 0.0

                    For J = 0 To RES.StressPoints(MyN).Z.GetUpperBound(0)
                        ' Only positive shear ratios can become the labelled maximum.
                        If RES.StressPoints(MyN).PYpileRES(J).StressCheckV > maxV Then
                            zi = RES.StressPoints(MyN).Z(J)
                            Xi = RES.StressPoints(MyN).X(J) + RES.StressPoints(MyN).D_Shaft(J) * DPP / 2.0F
                            maxV = RES.StressPoints(MyN).PYpileRES(J).StressCheckV
                        End If
                    Next

                    Yi = CInt(Yo + (MyG.Ymax - zi) * SCLY - 5)
                    X1 = CInt(Xo + (Xi - MyG.Xmin) * SCLX + 5)

                    g.DrawString(Math.Round(maxV, 3), MyFont, MyBrush, X1, Yi)
                End If

            End If
            MyBrush.Dispose()
            brSTR.Dispose()

        End Sub
        '// <summary⁄>
        '// Routine Name:  Draw_StressRatioGEONotes
        '// </summary⁄>
        Public Shared Sub Draw_StressRatioGEONotes(ByRef g As Graphics,
                                         ByRef RES As HelicalPileResults,
                                         ByRef MyStage As Integer,
                                         ByRef SP As Helical_Pile,
                                         ByRef MyX As Integer,
                                         ByRef MyY As Integer,
                                         ByRef MyFont As Font,
                                         ByRef MyBrush As Brush)
            ' Builds an eight-line text block: the GEO and STR ratios, design GEO compression and
            ' tension, ultimate GEO compression and tension, design STR, and ultimate STR
            ' compression. The block is drawn centred horizontally on MyX with its top at MyY.
            Dim C As String
            ' Precedence is the stage value, then the envelope maximum, then the global envelope
            ' maximum. When both flags are set, the global value wins because it is assigned last.
            Dim [CStr] As String = Math.Round(RES.StressCheckGEO(MyStage), 3)
            If Show_Envelopes Then
                [CStr] = Math.Round(RES.StressCheckMaxGEO, 3)
            End If

            If Show_GlobalEnvelopes Then
                [CStr] = Math.Round(RES.StressCheckMaxGEOGlobal, 3)
            End If

            [CStr] = "GEO= " & [CStr]

            ' The STR ratio follows the same precedence as GEO. The load lines below always use
            ' the stage value, whatever the envelope flags are.
            Dim CSTR1 As String = Math.Round(RES.StressCheckSTR(MyStage), 3)
            If Show_Envelopes Then
                CSTR1 = Math.Round(RES.StressCheckMaxSTR, 3)
            End If

            If Show_GlobalEnvelopes Then
                CSTR1 = Math.Round(RES.StressCheckMaxSTRGlobal, 3)
            End If


            CSTR1 = "STR= " & CSTR1

            Dim tLoad As String, tLoadT As String


            tLoadT = "P.des.GEO.comp= " & Math.Round(RES.PallGEO(MyStage), Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitF
            tLoad = "P.des.GEO.ten= " & Math.Round(RES.PallGEOtension(MyStage), Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitF
            C = [CStr] & vbNewLine & CSTR1 & vbNewLine & tLoadT & vbNewLine & tLoad & vbNewLine

            tLoadT = "P.ult.GEO.comp= " & Math.Round(RES.PultGEO(MyStage), Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitF
            tLoad = "P.ult.GEO.ten= " & Math.Round(RES.PultGEOtension(MyStage), Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitF
            C &= tLoadT & vbNewLine & tLoad

            tLoad = "P.des.STR= " & Math.Round(RES.PallSTR(MyStage), Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitF
            tLoadT = "P.ult.STR.comp= " & Math.Round(RES.PultSTR(MyStage), Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitF

            C &= vbNewLine & tLoad & vbNewLine & tLoadT

            Dim A6 As Double = Cos(SP.Angle * PI / 180) / Abs(Cos(SP.Angle * PI / 180))

            ' The width is measured with a 200-pixel layout limit, and half of it is subtracted to
            ' centre the block on MyX.
            Dim XX As Integer = CInt(MyX - g.MeasureString(C, MyFont, 200).ToSize.Width * 1 / 2)
            Dim YY As Integer = MyY + 0
            g.DrawString(C, MyFont, MyBrush, XX, YY)


        End Sub

    End Class
End Module
