' Draws filled result diagrams along a pile onto a GDI+ Graphics surface, one diagram per
' quantity, such as cap shear, soil reaction, axial load, displacement, rotation, side shear,
' water pressure and wave or flow load. Each Draw_ routine copies one value per stress point of W
' into two parallel arrays, READI and READJ. Where an OptAxisType is used, 0 picks the X
' component, 1 the Y component and 2 the resultant. It then hands both arrays to
' Draw_Along_Points, or to Draw_Along_Points_Perp for displacements and rotations.
' Draw_Along_Points turns the arrays into a closed polygon set off across the pile line, fills and
' outlines it, and can pass the same arrays on for min/max labelling. Runtime errors end a routine
' without drawing rather than reaching the caller.
Imports GMap.NET.WindowsForms.Markers
Imports Microsoft.VisualBasic.ApplicationServices
Imports netDxf.Tables
Imports System.ComponentModel.Design
Imports System.Diagnostics.Eventing
Imports System.Drawing.Drawing2D

Partial Module MOD_PileClass

    Partial Public Class Pile

        ''' <summary>
        ''' Draws the cap shear diagram twice, first with every value negated and then with the
        ''' values as stored, so the same shape appears mirrored on both sides of the pile line with
        ''' a crimson 2-pixel outline. An OptAxisType outside 0 to 2 leaves both arrays at zero and
        ''' draws flat diagrams.
        ''' </summary>
        Public Sub Draw_PileCap_Shear(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)
            ' Any runtime error, such as PYpileRES being Nothing at GetUpperBound, jumps to err_,
            ' so the pen is still disposed.
            On Error GoTo err_

            Dim MyPen As Pen = New Pen(Brushes.Crimson, 2)

            ' Array size follows PYpileRES, so READI and READJ have one entry per result record.
            Dim UB As Integer = W.PYpileRES.GetUpperBound(0)
            Dim READI(), READJ() As Double
            Dim i As Integer

            ReDim READI(UB)
            ReDim READJ(UB)

            ' Case 2 is the resultant of the two directions. For example, VcapTOP = 3 and
            ' VcapTOPYY = 4 give 5, negated here to -5.
            Select Case OptAxisType
                Case 0
                    For i = 0 To UB
                        READI(i) = -W.PYpileRES(i).VcapTOP
                        READJ(i) = -W.PYpileRES(i).VcapBOT
                    Next i
                Case 1
                    For i = 0 To UB
                        READI(i) = -W.PYpileRES(i).VcapTOPYY
                        READJ(i) = -W.PYpileRES(i).VcapTOPYY
                    Next i
                Case 2
                    For i = 0 To UB
                        READI(i) = -Math.Sqrt(W.PYpileRES(i).VcapTOP ^ 2 + W.PYpileRES(i).VcapTOPYY ^ 2)
                        READJ(i) = -Math.Sqrt(W.PYpileRES(i).VcapBOT ^ 2 + W.PYpileRES(i).VcapBOTYY ^ 2)
                    Next i
            End Select
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, READI, READJ, GeneralInfo.RoundF, Project3D.GeneralInfo.UnitF, False, True, False)

            ' The arrays are refilled in place with unnegated values for the second, mirrored
            ' pass.
            Select Case OptAxisType
                Case 0
                    For i = 0 To UB
                        READI(i) = W.PYpileRES(i).VcapTOP
                        READJ(i) = W.PYpileRES(i).VcapBOT
                    Next i
                Case 1
                    For i = 0 To UB
                        READI(i) = W.PYpileRES(i).VcapTOPYY
                        READJ(i) = W.PYpileRES(i).VcapTOPYY
                    Next i
                Case 2
                    For i = 0 To UB
                        READI(i) = Math.Sqrt(W.PYpileRES(i).VcapTOP ^ 2 + W.PYpileRES(i).VcapTOPYY ^ 2)
                        READJ(i) = Math.Sqrt(W.PYpileRES(i).VcapBOT ^ 2 + W.PYpileRES(i).VcapBOTYY ^ 2)
                    Next i
            End Select

            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, READI, READJ, GeneralInfo.RoundF, Project3D.GeneralInfo.UnitF, False, True, False)

' Reached both after normal drawing and after an error, so the pen created at the start is always
' released.
err_:
            MyPen.Dispose()

        End Sub

        Public Sub Draw_Pile_LateralSoilReactions(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)
            On Error GoTo err_

            Dim UB As Integer = W.PYpileRES.GetUpperBound(0)
            Dim READI(), READJ() As Double
            Dim i As Integer

            ReDim READI(UB)
            ReDim READJ(UB)

            ' Unknown OptAxisType values leave the zeroed arrays, which draw a diagram of zero
            ' width.
            Select Case OptAxisType
                Case 0
                    For i = 0 To UB
                        READI(i) = W.PYpileRES(i).HReaction_XX
                        READJ(i) = W.PYpileRES(i).HReaction_XX

                    Next i
                Case 1
                    For i = 0 To UB
                        READI(i) = W.PYpileRES(i).HReaction_YY
                        READJ(i) = W.PYpileRES(i).HReaction_YY

                    Next i
                Case 2
                    For i = 0 To UB
                        READI(i) = Math.Sqrt(W.PYpileRES(i).HReaction_XX ^ 2 + W.PYpileRES(i).HReaction_YY ^ 2)
                        READJ(i) = READI(i)
                    Next i
            End Select
            ' Uses the force rounding and unit, as the cap shear and axial diagrams do.
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, READI, READJ, GeneralInfo.RoundF, Project3D.GeneralInfo.UnitF, False, True)


err_:

        End Sub

        ''' <summary>
        ''' Draws axial load along the pile, with an optional cap-load diagram drawn first
        ''' underneath it.
        ''' </summary>
        Public Sub Draw_Pile_AxialLoadDistribution(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptShowCap As Boolean)
            On Error GoTo err_

            Dim UB As Integer = W.PYpileRES.GetUpperBound(0)
            Dim READI(), READJ() As Double
            Dim i As Integer

            ReDim READI(UB)
            ReDim READJ(UB)

            ' The cap diagram is drawn before the axial one, so the axial fill and outline are
            ' painted over it where they overlap.
            If OptShowCap Then
                For i = 0 To UB
                    READI(i) = W.PYpileRES(i).Pcap
                    READJ(i) = W.PYpileRES(i).Pcap

                Next i

                ' The pen is local to this branch and is disposed straight after its single use.
                Dim MyPen As Pen = New Pen(Color.Red, 2)

                Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, Brushes.Orange, MyPen, Offset, READI, READJ, GeneralInfo.RoundF, Project3D.GeneralInfo.UnitF, False, True)
                MyPen.Dispose()

            End If

            ' The same arrays are reused. Paxial and PaxialBot differ per point, so the outline
            ' steps from one to the other at each point.
            For i = 0 To UB
                READI(i) = W.PYpileRES(i).Paxial
                READJ(i) = W.PYpileRES(i).PaxialBot

            Next i
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, READI, READJ, GeneralInfo.RoundF, Project3D.GeneralInfo.UnitF, False, True)

err_:

        End Sub

        ''' <summary>
        ''' Lateral displacements are drawn with Draw_Along_Points_Perp, using the displacement
        ''' rounding and unit rather than the force ones.
        ''' </summary>
        Public Sub Draw_Pile_LateralDisplacements(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)
            On Error GoTo err_

            Dim UB As Integer = W.PYpileRES.GetUpperBound(0)
            Dim READI(), READJ() As Double
            Dim i As Integer

            ReDim READI(UB)
            ReDim READJ(UB)



            Select Case OptAxisType
                Case 0
                    For i = 0 To UB
                        READI(i) = W.PYpileRES(i).DX
                        READJ(i) = W.PYpileRES(i).DX
                    Next i
                Case 1
                    For i = 0 To UB
                        READI(i) = W.PYpileRES(i).DY
                        READJ(i) = W.PYpileRES(i).DY
                    Next i
                ' Mode 2 reads the stored DxMax field directly instead of combining DX and DY
                ' here.
                Case 2
                    For i = 0 To UB
                        READI(i) = W.PYpileRES(i).DxMax
                        READJ(i) = W.PYpileRES(i).DxMax
                    Next i
            End Select
            Draw_Along_Points_Perp(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, READI, READJ, GeneralInfo.RoundDX, Project3D.GeneralInfo.UnitD, False, True)


err_:

        End Sub

        ''' <summary>
        ''' Draws vertical displacement DZ. OptAxisType is accepted but not read, so every mode
        ''' draws the same diagram.
        ''' </summary>
        Public Sub Draw_Pile_VerticalDisplacement(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)
            On Error GoTo err_

            Dim UB As Integer = W.PYpileRES.GetUpperBound(0)
            Dim READI(), READJ() As Double
            Dim i As Integer

            ReDim READI(UB)
            ReDim READJ(UB)


            For i = 0 To UB
                READI(i) = W.PYpileRES(i).DZ
                READJ(i) = W.PYpileRES(i).DZ
            Next i

            Draw_Along_Points_Perp(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, READI, READJ, GeneralInfo.RoundDX, Project3D.GeneralInfo.UnitD, False, True)


err_:

        End Sub

        ''' <summary>
        ''' Rotations go through DEG before drawing, and the label uses 3 as the rounding argument
        ''' and "deg" as the unit text instead of the GeneralInfo settings.
        ''' </summary>
        Public Sub Draw_Pile_LateralRotations(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)
            On Error GoTo err_

            Dim UB As Integer = W.PYpileRES.GetUpperBound(0)
            Dim READI(), READJ() As Double
            Dim i As Integer

            ReDim READI(UB)
            ReDim READJ(UB)

            Select Case OptAxisType
                Case 0
                    For i = 0 To UB
                        READI(i) = DEG(W.PYpileRES(i).RX)
                        READJ(i) = DEG(W.PYpileRES(i).RX)
                    Next i
                Case 1
                    For i = 0 To UB
                        READI(i) = DEG(W.PYpileRES(i).RY)
                        READJ(i) = DEG(W.PYpileRES(i).RY)
                    Next i
                Case 2
                    For i = 0 To UB
                        ' The resultant is taken from RX and RY before DEG is applied, not after.
                        READI(i) = DEG(Math.Sqrt(W.PYpileRES(i).RX ^ 2 + W.PYpileRES(i).RY ^ 2))
                        READJ(i) = DEG(Math.Sqrt(W.PYpileRES(i).RX ^ 2 + W.PYpileRES(i).RY ^ 2))

                    Next i
            End Select
            Draw_Along_Points_Perp(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, READI, READJ, 3, "deg", False, True)

err_:

        End Sub

        ''' <summary>
        ''' Draws shaft side shear from W.tf_shaft, using the pen stored in DrawResultsSettings
        ''' entry 44 and the UnitS label.
        ''' </summary>
        Public Sub Draw_Pile_SideShear(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double)
            On Error GoTo err_


            ' tf_shaft sets the point count, so W.X and W.Z in Draw_Along_Points must have at
            ' least this many entries.
            Dim UB As Integer = W.tf_shaft.GetUpperBound(0)
            Dim READI(), READJ() As Double
            Dim i As Integer

            ReDim READI(UB)
            ReDim READJ(UB)


            For i = 0 To UB
                READI(i) = W.tf_shaft(i)
                READJ(i) = W.tf_shaft(i)
            Next i
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, DrawResultsSettings(44).MyPen, Offset, READI, READJ, GeneralInfo.RoundF, Project3D.GeneralInfo.UnitS, False, True)

err_:

        End Sub

        ''' <summary>
        ''' Takes its size from tf_shaft but reads W.c, so c must be at least as long as tf_shaft.
        ''' Otherwise the index error jumps to err_ and nothing is drawn.
        ''' </summary>
        Public Sub Draw_Pile_SuOrC(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double)
            On Error GoTo err_


            Dim UB As Integer = W.tf_shaft.GetUpperBound(0)
            Dim READI(), READJ() As Double
            Dim i As Integer

            ReDim READI(UB)
            ReDim READJ(UB)


            For i = 0 To UB
                READI(i) = W.c(i)
                READJ(i) = W.c(i)
            Next i
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, DrawResultsSettings(48).MyPen, Offset, READI, READJ, GeneralInfo.RoundF, Project3D.GeneralInfo.UnitS, False, True)

err_:

        End Sub

        ''' <summary>
        ''' Draws water pressure W.U with a blue outline. OptAxisType is not read.
        ''' </summary>
        Public Sub Draw_Pile_WatePressures(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)
            On Error GoTo err_


            Dim UB As Integer = W.U.GetUpperBound(0)
            Dim READI(), READJ() As Double
            Dim i As Integer

            ReDim READI(UB)
            ReDim READJ(UB)


            For i = 0 To UB
                READI(i) = W.U(i)
                READJ(i) = W.U(i)
            Next i
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Blue, Offset, READI, READJ, GeneralInfo.RoundF, Project3D.GeneralInfo.UnitF, False, True)

err_:

        End Sub

        ''' <summary>
        ''' Draws wave load per point in X, Y or resultant form. uWaveY must be at least as long as
        ''' uWaveX for modes 1 and 2.
        ''' </summary>
        Public Sub Draw_Pile_LateralWaveLoads(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)
            On Error GoTo err_

            Dim UB As Integer = W.uWaveX.GetUpperBound(0)
            Dim READI(), READJ() As Double
            Dim i As Integer

            ReDim READI(UB)
            ReDim READJ(UB)

            Select Case OptAxisType
                Case 0
                    For i = 0 To UB
                        READI(i) = W.uWaveX(i)
                        READJ(i) = W.uWaveX(i)

                    Next i
                Case 1
                    For i = 0 To UB
                        READI(i) = W.uWaveY(i)
                        READJ(i) = W.uWaveY(i)

                    Next i
                ' READJ copies READI, so the resultant is computed once per point.
                Case 2
                    For i = 0 To UB
                        READI(i) = Math.Sqrt(W.uWaveX(i) ^ 2 + W.uWaveY(i) ^ 2)
                        READJ(i) = READI(i)
                    Next i
            End Select

            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, READI, READJ, GeneralInfo.RoundF, Project3D.GeneralInfo.UnitF, False, True)

err_:

        End Sub

        ''' <summary>
        ''' Flow load diagram, built the same way as the wave load diagram.
        ''' </summary>
        Public Sub Draw_Pile_LateralFlowLoads(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptAxisType As Integer)
            On Error GoTo err_

            ' Size comes from uWaveX while the values come from uFlowX and uFlowY, so those arrays
            ' must be at least as long as uWaveX.
            Dim UB As Integer = W.uWaveX.GetUpperBound(0)
            Dim READI(), READJ() As Double
            Dim i As Integer

            ReDim READI(UB)
            ReDim READJ(UB)

            Select Case OptAxisType
                Case 0
                    For i = 0 To UB
                        READI(i) = W.uFlowX(i)
                        READJ(i) = W.uFlowX(i)

                    Next i
                Case 1
                    For i = 0 To UB
                        READI(i) = W.uFlowY(i)
                        READJ(i) = W.uFlowY(i)

                    Next i
                Case 2
                    For i = 0 To UB
                        READI(i) = Math.Sqrt(W.uFlowX(i) ^ 2 + W.uFlowY(i) ^ 2)
                        READJ(i) = READI(i)
                    Next i
            End Select
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, READI, READJ, GeneralInfo.RoundF, Project3D.GeneralInfo.UnitF, False, True)

err_:

        End Sub

        ''' <summary>
        ''' Builds one closed polygon from a baseline along the pile, shifted sideways by Offset,
        ''' out to the plotted values and back. It fills the polygon with a translucent copy of
        ''' MyFillBrush's colour and outlines it with MyPen. Exceptions inside the Try are
        ''' swallowed, so a failed drawing shows nothing but cleanup and labelling still run.
        ''' </summary>
        Public Sub Draw_Along_Points(ByRef g As Graphics, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByVal MyPen As Pen, ByRef Offset As Double, ByRef VALI() As Double, ByRef VALJ() As Double, ByVal iR As Integer, ByVal MyUnit As String, ByRef OptTypeValSwitch As Boolean, ByRef Show_MinMaxB As Boolean)
            Dim MyFont As New Font("Arial", 8, FontStyle.Regular)
            Dim i, UB, X2, X1, Y2, Y1, X3, Y3 As Integer
            Dim MyBrush As New SolidBrush(Color.Black)
            Dim MyTextBrush As New SolidBrush(Color.Black)
            ' Model coordinates map to pixels as Xo + (X - Xmin)*SX and Yo + (Ymax - Z)*SY, so
            ' larger Z plots higher on screen.
            Dim SX As Double = MyG.ScaleX
            Dim SY As Double = MyG.ScaleY
            Dim MyPath As New GraphicsPath()

            Try
                UB = VALI.GetUpperBound(0)
                ' Plots values across the line joining the first and last points. The angle found
                ' for that line is turned by a quarter turn to give the direction.
                Dim Ang As Double = FindAnglefromX(W.X(UB), W.Z(UB), W.X(0), W.Z(0))
                Ang += Math.PI / 2

                ' The polygon starts on the offset baseline at point 0, where the value is zero.
                ' Offset is scaled by SX and SY because it is in model units.
                i = 0
                Y1 = CInt(Yo + (MyG.Ymax - W.Z(i)) * SY + Offset * Math.Sin(Ang) * SY)
                X1 = CInt(Xo + (W.X(i) - MyG.Xmin) * SX - Offset * Math.Cos(Ang) * SX)

                Dim Alpha As Integer
                ' Values are scaled by SCLDraw only, so SCLDraw is pixels per unit of value. For
                ' example, VALI = 10 with SCLDraw = 2 sets the point 20 pixels off the baseline.
                For i = 0 To UB
                    Y2 = CInt(Yo + (MyG.Ymax - W.Z(i)) * SY + VALI(i) * SCLDraw * Math.Sin(Ang) + Offset * Math.Sin(Ang) * SY)
                    X2 = CInt(Xo + (W.X(i) - MyG.Xmin) * SX - VALI(i) * SCLDraw * Math.Cos(Ang) - Offset * Math.Cos(Ang) * SX)
                    MyPath.AddLine(X1, Y1, X2, Y2)

                    ' At the same station the outline then moves to the J value. With VALI = 10
                    ' and VALJ = 4 at SCLDraw = 2, it steps from 20 to 8 pixels, showing a jump in
                    ' the diagram there.
                    Y3 = CInt(Yo + (MyG.Ymax - W.Z(i)) * SY + VALJ(i) * SCLDraw * Math.Sin(Ang) + Offset * Math.Sin(Ang) * SY)
                    X3 = CInt(Xo + (W.X(i) - MyG.Xmin) * SX - VALJ(i) * SCLDraw * Math.Cos(Ang) - Offset * Math.Cos(Ang) * SX)
                    MyPath.AddLine(X2, Y2, X3, Y3)

                    X1 = X3
                    Y1 = Y3
                Next i

                ' Drops back to the zero-value baseline at the last point.
                i = UB
                Y1 = CInt(Yo + (MyG.Ymax - W.Z(i)) * SY + Offset * Math.Sin(Ang) * SY)
                X1 = CInt(Xo + (W.X(i) - MyG.Xmin) * SX - Offset * Math.Cos(Ang) * SX)
                MyPath.AddLine(X2, Y2, X1, Y1)
                ' Closing the figure joins the last baseline point to the first, so the fill lies
                ' between the baseline and the value curve.
                MyPath.CloseFigure()

                ' Whatever ShowTransparentLevel holds, the alpha passed on is never below 25, so
                ' the fill never becomes fully transparent.
                Alpha = CInt(Math.Max(ShowTransparentLevel, 25.0))
                MyBrush.Color = ReturnColor(ShowTransparentModel, Alpha, MyFillBrush.Color)

                ' Fill comes before outline so the pen line stays visible on top of the fill.
                g.FillPath(MyBrush, MyPath)
                g.DrawPath(MyPen, MyPath)
            Catch ex As Exception
            End Try

            ' Disposal sits outside the Try so these objects are released whether or not drawing
            ' failed.
            MyPath.Dispose()
            MyTextBrush.Dispose()
            MyBrush.Dispose()
            MyFont.Dispose()

            ' Labels get the original value arrays, rounding and unit, and run even when the
            ' polygon drawing failed.
            If Show_MinMaxB Then
                PlotValuesLocalMaximaMin(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, VALI, VALJ, iR, MyUnit, OptTypeValSwitch)
            End If
        End Sub

    End Class

End Module
