' Builds and checks the force polygon of one slope-stability slice, and supplies the per-slice
' terms for an iterative solution of slice equilibrium. Both polygon routines start with the
' weight, drawn from (0, Wn) down to the origin. They then chain each nonzero force head to tail
' in the same fixed order: one draws labelled graph curves, the other collects the vertices that
' ForceXunbalance uses to measure horizontal closure. Force_GenerateMomentsForcesToSlices adds to
' FsupX, FsupY and MFX, which the polygon and MP_SetRiTi later read. MP_SetFiX must run before the
' MP_ routines that read MP_F_xL or MP_F_xR.
Imports HelixPile.Mod_Math
Imports System.Math

Partial Module MOD_SlopeStabl

    Partial Public Class SlopeSlice

        ''' <summary>
        ''' Draws the polygon as separate two-point curves on the picker. Each optional force is
        ''' skipped when zero, so the next segment starts where the last drawn one ended.
        ''' </summary>
        Public Sub GenerateSliceForcePolygon(ByRef graph As correlationControl.CorrelationValuePicker, ByRef S As SlopeSlice, ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim xs(1) As Double
            Dim ys(1) As Double
            Dim topAngle As Double
            ' Force-per-length unit, appended to every label and both axis titles.
            Dim unitText As String = " " & MyI.UnitF & "/" & MyI.UnitL
            topAngle = S.aT
            Dim baseAngle As Double = S.an
            xs(0) = 0
            ' The first segment runs from (0, Wn) to (0, 0), so the chain of later forces starts
            ' at the origin.
            ys(0) = S.Wn
            xs(1) = 0
            ys(1) = 0
            Dim curve As New correlationControl.GraphCurve("Weight= " & Round(S.Wn, 3) & unitText, Color.Violet, xs, ys)
            curve.Width = 3
            graph.addCurve(curve)
            Dim title As String
            ' Each block first moves the old end point into index 0, then computes the new end
            ' from it. The order of blocks fixes the order of the path.
            If S.FsupY <> 0 Then
                xs(0) = xs(1)
                ys(0) = ys(1)
                xs(1) = xs(0)
                ys(1) = ys(0) - S.FsupY
                Dim supportYCurve As New correlationControl.GraphCurve("Support force Y at slice base= " & Round(S.FsupY, 3) & unitText, Color.DarkGreen, xs, ys)
                supportYCurve.Width = 2
                graph.addCurve(supportYCurve)
            End If
            If S.FsupX <> 0 Then
                xs(0) = xs(1)
                ys(0) = ys(1)
                ' Support forces are subtracted, so a positive FsupY or FsupX is drawn downward or
                ' leftward.
                xs(1) = xs(0) - S.FsupX
                ys(1) = ys(0)
                Dim supportXCurve As New correlationControl.GraphCurve("Support Fx at slice base= " & Round(S.FsupX, 3) & unitText, Color.DarkGreen, xs, ys)
                supportXCurve.Width = 2
                graph.addCurve(supportXCurve)
            End If
            If S.UtF <> 0 Then
                ' Top water and wave segments start at the previous endpoint, like the other forces.
                ' The URF segment continues from the end of whichever of them was drawn last.
                xs(0) = xs(1)
                ys(0) = ys(1)
                ' Top water acts normal to the top surface at angle aT. For aT = 0, the segment
                ' goes straight down by UtF with no horizontal part.
                xs(1) = xs(0) - S.UtF * Sin(topAngle)
                ys(1) = ys(0) - S.UtF * Cos(topAngle)
                Dim topWaterCurve As New correlationControl.GraphCurve("Top water force= " & Round(S.UtF, 3) & unitText, Color.Blue, xs, ys)
                graph.addCurve(topWaterCurve)
            End If
            If S.uTwave <> 0 Then
                xs(0) = xs(1)
                ys(0) = ys(1)
                xs(1) = xs(0) - S.uTwave * Sin(topAngle)
                ys(1) = ys(0) - S.uTwave * Cos(topAngle)
                Dim waveCurve As New correlationControl.GraphCurve("Top wave force= " & Round(S.uTwave, 3) & unitText, Color.BlueViolet, xs, ys)
                graph.addCurve(waveCurve)
            End If
            If S.URF <> 0 Then
                xs(0) = xs(1)
                ys(0) = ys(1)
                xs(1) = xs(1) - S.URF
                ys(1) = ys(0)
                curve = New correlationControl.GraphCurve("Right hor. water force= " & Round(S.URF, 3) & unitText, Color.LightBlue, xs, ys)
                graph.addCurve(curve)
            End If
            If S.EiR <> 0 Then
                xs(0) = xs(1)
                ys(0) = ys(1)
                xs(1) = xs(0) - S.EiR
                ys(1) = ys(0)
                curve = New correlationControl.GraphCurve("Right hor. Interslice force= " & Round(S.EiR, 3) & unitText, Color.BurlyWood, xs, ys)
                graph.addCurve(curve)
            End If
            If S.TR <> 0 Then
                xs(0) = xs(1)
                ys(0) = ys(1)
                xs(1) = xs(0)
                ' The vertical step is -TR·DR_Side, so the label shows that signed step rather
                ' than TR itself. The left-side shear below uses +TL·DR_Side.
                ys(1) = ys(0) - S.TR * S.DR_Side
                curve = New correlationControl.GraphCurve("Right vertical Interslice Shear= " & Round(-S.TR * S.DR_Side, 3) & unitText, Color.BurlyWood, xs, ys)
                graph.addCurve(curve)
            End If
            xs(0) = xs(1)
            ys(0) = ys(1)
            ' The normal reaction is always drawn. For an = 0 it points straight up by N, and a
            ' steeper base tilts it toward positive x by N·sin(an).
            xs(1) = xs(0) + S.N * Sin(S.an)
            ys(1) = ys(0) + S.N * Cos(S.an)
            curve = New correlationControl.GraphCurve("Normal slice reaction= " & Round(S.N, 3) & unitText, Color.Black, xs, ys)
            curve.Width = 2
            graph.addCurve(curve)
            If S.ULF <> 0 Then
                xs(0) = xs(1)
                ys(0) = ys(1)
                xs(1) = xs(0) + S.ULF
                ys(1) = ys(0)
                curve = New correlationControl.GraphCurve("Left hor. water force= " & Round(S.ULF, 3) & unitText, Color.Cyan, xs, ys)
                graph.addCurve(curve)
            End If
            If S.EiL <> 0 Then
                xs(0) = xs(1)
                ys(0) = ys(1)
                xs(1) = xs(0) + S.EiL
                ys(1) = ys(0)
                curve = New correlationControl.GraphCurve("Left hor. Interslice force= " & Round(S.EiL, 3) & unitText, Color.Brown, xs, ys)
                graph.addCurve(curve)
            End If
            If S.TL <> 0 Then
                xs(0) = xs(1)
                ys(0) = ys(1)
                xs(1) = xs(0)
                ys(1) = ys(0) + S.TL * S.DR_Side
                curve = New correlationControl.GraphCurve("Left vertical Interslice Shear= " & Round(S.TL * S.DR_Side, 3) & unitText, Color.BurlyWood, xs, ys)
                graph.addCurve(curve)
            End If
            xs(0) = xs(1)
            ys(0) = ys(1)
            ' The horizontal part of base shear is forced positive by Abs, then sign-set by
            ' DR_Side; the vertical part keeps its sign. Example: tB = 4, base angle 30°, DR_Side
            ' = 1 gives x + 3.464 and y − 2.
            xs(1) = xs(0) + Abs(S.tB * Cos(baseAngle)) * S.DR_Side
            ys(1) = ys(0) - S.tB * Sin(baseAngle) * S.DR_Side
            curve = New correlationControl.GraphCurve("Bottom mobilized shear= " & Round(S.tB, 3) & unitText, Color.Red, xs, ys)
            graph.addCurve(curve)
            ' Only a positive base water force is drawn; zero or negative UbF is skipped, unlike
            ' the other forces, which need only be nonzero.
            If S.UbF > 0 Then
                xs(0) = xs(1)
                ys(0) = ys(1)
                xs(1) = xs(0) + S.UbF * Sin(baseAngle)
                ys(1) = ys(0) + S.UbF * Cos(baseAngle)
                curve = New correlationControl.GraphCurve("Bottom water force= " & Round(S.UbF, 3) & unitText, Color.Blue, xs, ys)
                curve.Width = 2
                graph.addCurve(curve)
            End If
            If S.QsurY <> 0 Then
                xs(0) = xs(1)
                ys(0) = ys(1)
                xs(1) = xs(0)
                ys(1) = ys(0) - S.QsurY
                curve = New correlationControl.GraphCurve("Surcharge Z= " & Round(S.QsurY, 3) & unitText, Color.Orange, xs, ys)
                graph.addCurve(curve)
            End If
            If S.QsurX <> 0 Then
                xs(0) = xs(1)
                ys(0) = ys(1)
                xs(1) = xs(0) + S.QsurX
                ys(1) = ys(0)
                curve = New correlationControl.GraphCurve("Surcharge X= " & Round(S.QsurX, 3) & unitText, Color.Orange, xs, ys)
                graph.addCurve(curve)
            End If
            If S.FEQ_X <> 0 Then
                xs(0) = xs(1)
                ys(0) = ys(1)
                xs(1) = xs(0) + S.FEQ_X
                ys(1) = ys(0)
                curve = New correlationControl.GraphCurve("Seismic X= " & Round(S.FEQ_X, 3) & unitText, Color.DarkRed, xs, ys)
                graph.addCurve(curve)
            End If
            If S.FEQ_Y <> 0 Then
                xs(0) = xs(1)
                ys(0) = ys(1)
                xs(1) = xs(0)
                ys(1) = ys(0) + S.FEQ_Y
                curve = New correlationControl.GraphCurve("Seismic Z= " & Round(S.FEQ_Y, 3) & unitText, Color.DarkRed, xs, ys)
                graph.addCurve(curve)
            End If
            If S.DELTA_FEx <> 0 Then
                xs(0) = xs(1)
                ys(0) = ys(1)
                ' This last segment returns horizontally to x = 0 whatever the size of DELTA_FEx;
                ' the label only reports the value.
                xs(1) = 0
                ys(1) = ys(0)
                Dim deltaCurve As New correlationControl.GraphCurve("Delta Fx on Vertical ends= " & Round(S.DELTA_FEx, 3) & unitText, Color.Green, xs, ys)
                graph.addCurve(deltaCurve)
            End If
            graph.XAxisTitle = "Horizontal Force" & unitText
            graph.YAxisTitle = "Vertical Force" & unitText
            ' The base angle and FR are held in radians and converted to degrees for the title.
            ' Support totals are added only when nonzero.
            title = "Slope Stability Slice " & S.Index & ": Force Polygon, bot angle= " & Round(baseAngle * 180 / PI, 2) & "deg." & vbCrLf & "Average FR= " & Round(S.FR * 180 / PI, 2) & "deg, average c= " & Round(S.c, 3) & " " & MyI.UnitS
            If S.Nnails <> 0 Then
                title = title & ", Nsupports= " & Round(S.Nnails, 3) & unitText
            End If
            If S.tBnails <> 0 Then
                title = title & ", tRes.Sup= " & Round(S.tBnails, 3) & unitText
            End If
            graph.GraphTitle = title
        End Sub

        ''' <summary>
        ''' Builds the same vertex path as GenerateSliceForcePolygon, in the same order and with the
        ''' same skip rules, into Xv and yv. Both arrays are redimensioned here, so any content the
        ''' caller passed in is replaced.
        ''' </summary>
        Public Sub GenerateSliceForcePolygonPathNew(ByRef S As SlopeSlice, ByRef Xv() As Double, ByRef yv() As Double, ByRef MyI As MODprojectInfo.ProjectInformation)
            ReDim Xv(1)
            ReDim yv(1)
            Dim topAngle As Double
            ' count is the index of the last vertex. Indexes 0 and 1 hold the weight segment, and
            ' each included force appends one vertex.
            Dim count As Integer = 1
            topAngle = S.aT
            Dim baseAngle As Double = S.an
            Xv(0) = 0
            yv(0) = S.Wn
            Xv(1) = 0
            yv(1) = 0
            If S.FsupY <> 0 Then
                count = count + 1
                ' ReDim Preserve grows the arrays by one and keeps earlier vertices, so vertex
                ' count equals count + 1 at the end.
                ReDim Preserve Xv(count)
                ReDim Preserve yv(count)
                Xv(count) = Xv(count - 1)
                yv(count) = yv(count - 1) - S.FsupY
            End If
            If S.FsupX <> 0 Then
                count = count + 1
                ReDim Preserve Xv(count)
                ReDim Preserve yv(count)
                Xv(count) = Xv(count - 1) - S.FsupX
                yv(count) = yv(count - 1)
            End If
            If S.UtF <> 0 Then
                count = count + 1
                ReDim Preserve Xv(count)
                ReDim Preserve yv(count)
                Xv(count) = Xv(count - 1) - S.UtF * Sin(topAngle)
                yv(count) = yv(count - 1) - S.UtF * Cos(topAngle)
            End If
            If S.uTwave <> 0 Then
                count = count + 1
                ReDim Preserve Xv(count)
                ReDim Preserve yv(count)
                Xv(count) = Xv(count - 1) - S.uTwave * Sin(topAngle)
                yv(count) = yv(count - 1) - S.uTwave * Cos(topAngle)
            End If
            If S.URF <> 0 Then
                count = count + 1
                ReDim Preserve Xv(count)
                ReDim Preserve yv(count)
                Xv(count) = Xv(count - 1) - S.URF
                yv(count) = yv(count - 1)
            End If
            If S.EiR <> 0 Then
                count = count + 1
                ReDim Preserve Xv(count)
                ReDim Preserve yv(count)
                Xv(count) = Xv(count - 1) - S.EiR
                yv(count) = yv(count - 1)
            End If
            If S.TR <> 0 Then
                count = count + 1
                ReDim Preserve Xv(count)
                ReDim Preserve yv(count)
                Xv(count) = Xv(count - 1)
                yv(count) = yv(count - 1) - S.TR * S.DR_Side
            End If
            ' The normal and base-shear vertices are always appended, so the path has at least
            ' four points.
            count = count + 1
            ReDim Preserve Xv(count)
            ReDim Preserve yv(count)
            Xv(count) = Xv(count - 1) + S.N * Sin(S.an)
            yv(count) = yv(count - 1) + S.N * Cos(S.an)
            If S.ULF <> 0 Then
                count = count + 1
                ReDim Preserve Xv(count)
                ReDim Preserve yv(count)
                Xv(count) = Xv(count - 1) + S.ULF
                yv(count) = yv(count - 1)
            End If
            If S.EiL <> 0 Then
                count = count + 1
                ReDim Preserve Xv(count)
                ReDim Preserve yv(count)
                Xv(count) = Xv(count - 1) + S.EiL
                yv(count) = yv(count - 1)
            End If
            If S.TL <> 0 Then
                count = count + 1
                ReDim Preserve Xv(count)
                ReDim Preserve yv(count)
                Xv(count) = Xv(count - 1)
                yv(count) = yv(count - 1) + S.TL * S.DR_Side
            End If
            count = count + 1
            ReDim Preserve Xv(count)
            ReDim Preserve yv(count)
            Xv(count) = Xv(count - 1) + Abs(S.tB * Cos(baseAngle)) * S.DR_Side
            yv(count) = yv(count - 1) - S.tB * Sin(baseAngle) * S.DR_Side
            If S.UbF > 0 Then
                count = count + 1
                ReDim Preserve Xv(count)
                ReDim Preserve yv(count)
                Xv(count) = Xv(count - 1) + S.UbF * Sin(baseAngle)
                yv(count) = yv(count - 1) + S.UbF * Cos(baseAngle)
            End If
            If S.QsurY <> 0 Then
                count = count + 1
                ReDim Preserve Xv(count)
                ReDim Preserve yv(count)
                Xv(count) = Xv(count - 1)
                yv(count) = yv(count - 1) - S.QsurY
            End If
            If S.QsurX <> 0 Then
                count = count + 1
                ReDim Preserve Xv(count)
                ReDim Preserve yv(count)
                Xv(count) = Xv(count - 1) + S.QsurX
                yv(count) = yv(count - 1)
            End If
            If S.FEQ_X <> 0 Then
                count = count + 1
                ReDim Preserve Xv(count)
                ReDim Preserve yv(count)
                Xv(count) = Xv(count - 1) + S.FEQ_X
                yv(count) = yv(count - 1)
            End If
            If S.FEQ_Y <> 0 Then
                count = count + 1
                ReDim Preserve Xv(count)
                ReDim Preserve yv(count)
                Xv(count) = Xv(count - 1)
                yv(count) = yv(count - 1) + S.FEQ_Y
            End If
            ' When DELTA_FEx is nonzero, the final vertex has x = 0, so ForceXunbalance then
            ' returns 0.
            If S.DELTA_FEx <> 0 Then
                count = count + 1
                ReDim Preserve Xv(count)
                ReDim Preserve yv(count)
                Xv(count) = 0
                yv(count) = yv(count - 1)
            End If
        End Sub

        ''' <summary>
        ''' Inclusive test of whether (X1, Z1) lies within the slice between its base and top lines.
        ''' </summary>
        Public Function PointInSlice(ByRef X1 As Double, ByRef Z1 As Double) As Boolean
            Dim inside As Boolean = False
            ' A cheap bounding-box test first rejects points outside the slice's x range or beyond
            ' the extreme top and base elevations, before any interpolation.
            If X1 >= Xs1 And X1 <= Xs2 AndAlso Not (Z1 > Max(ZT1, ZT2)) AndAlso Not (Z1 < Min(Zs1, Zs2)) Then
                Dim topZ As Double = Mod_Math.Find_VALinBetweenX(X1, Xs1, ZT1, Xs2, ZT2)
                Dim baseZ As Double = Mod_Math.Find_VALinBetweenX(X1, Xs1, Zs1, Xs2, Zs2)
                ' Top and base elevations are evaluated at X1 from the slice edge values. Points
                ' exactly on either line count as inside.
                If Z1 <= topZ And Z1 >= baseZ Then
                    inside = True
                End If
            End If
            Return inside
        End Function

        ''' <summary>
        ''' Puts a triangular hydrostatic water force on one vertical side of the slice, with water
        ''' depth from base to top on that side. DR_Side ≤ 0 uses the left edge (ULF, YWL_EL),
        ''' otherwise the right edge (URF, YWR_EL). The function returns Nothing.
        ''' </summary>
        Public Function SetTensionSlice(ByRef DR_Side As Integer, ByRef FillWithWater As Boolean, ByRef GWT As MODwater.GroundWater, ByRef MyI As MODprojectInfo.ProjectInformation) As Object
            Dim waterForce As Double
            If DR_Side <= 0 Then
                ' Force = h·γ·h/2, with h = ZT − Zs and γ = g·ConvG. Example: h = 2 and γ = 9.81
                ' give 19.62.
                waterForce = (ZT1 - Zs1) * GWT.g * MyI.ConvG * (ZT1 - Zs1) / 2
                ULF = waterForce
                YWL_EL = ZT1
            Else
                waterForce = (ZT2 - Zs2) * GWT.g * MyI.ConvG * (ZT2 - Zs2) / 2
                URF = waterForce
                YWR_EL = ZT2
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Horizontal closure error of the slice's force polygon: start x minus final x. The start
        ''' x is 0, so this is the negated final x; a final x of 0.2 gives −0.2, and a closed
        ''' polygon gives 0.
        ''' </summary>
        Public Function ForceXunbalance(ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim unbalance As Double
            Dim xv() As Double = Nothing, yv() As Double = Nothing
            GenerateSliceForcePolygonPathNew(Me, xv, yv, MyI)
            unbalance = xv(0) - xv(UBound(xv))
            Return unbalance
        End Function

        ''' <summary>
        ''' Sets MP_Ri, the available base resistance, and MP_Ti, the driving force along the base.
        ''' Both come from resolving vertical loads, horizontal loads and top water onto the base
        ''' direction anDIR.
        ''' </summary>
        Public Sub MP_SetRiTi()
            If DR_Side <= 0 Then
                ' Vertical load is FsupY + QsurY + Wn(1 − Az), and horizontal loads include
                ' seismic Wn·Ax. The normal part times tan(FR), plus c·L and tieback resistance,
                ' gives the resistance.
                MP_Ri = ((FsupY + QsurY + Wn * (1 - Az)) * Cos(anDIR) - (-FsupX + QsurX + ULF - URF + Wn * Ax) * Sin(anDIR) + (UtF + uTwave) * Cos(aTdir - anDIR) - UbF) * Tan(FR) + c * L + tBtiebacks + tBwall * 0
                MP_Ti = (FsupY + QsurY + Wn * (1 - Az)) * Sin(anDIR) + (ULF - URF - FsupX + QsurX + Ax * Wn) * Cos(anDIR) - (UtF + uTwave) * Sin(aTdir - anDIR)
            Else
                ' For DR_Side > 0 the horizontal terms change sign and Ax is taken as Abs(Ax), so
                ' the seismic load adds in the driving direction either way.
                MP_Ri = ((FsupY + QsurY + Wn * (1 - Az)) * Cos(anDIR) - (FsupX - QsurX - ULF + URF + Wn * Abs(Ax)) * Sin(anDIR) + (UtF + uTwave) * Cos(aTdir - anDIR) - UbF) * Tan(FR) + c * L + tBtiebacks + tBwall * 0
                MP_Ti = (FsupY + QsurY + Wn * (1 - Az)) * Sin(anDIR) + (-ULF + URF + FsupX - QsurX + Abs(Ax) * Wn) * Cos(anDIR) - (UtF + uTwave) * Sin(aTdir - anDIR)
            End If
        End Sub

        ''' <summary>
        ''' Returns sin(π·r^V)^M, with r = (x − a)/(b − a). For x from a to b, r runs 0 to 1 and the
        ''' value rises from 0 to a peak and back to 0; with M = V = 1, x at the midpoint gives 1. b
        ''' must differ from a.
        ''' </summary>
        Public Function MP_FxSIN(ByRef x As Double, ByRef a As Double, ByRef b As Double, ByRef M As Double, ByRef V As Double) As Double
            Return Sin(PI * ((x - a) / (b - a)) ^ V) ^ M
        End Function

        ''' <summary>
        ''' Stores the interslice function at the slice's left (Xs1) and right (Xs2) edges for the
        ''' later MP_ routines.
        ''' </summary>
        Public Sub MP_SetFiX(ByRef M As Double, ByRef V As Double, ByRef Xmin As Double, ByRef Xmax As Double)
            MP_F_xL = MP_FxSIN(Xs1, Xmin, Xmax, M, V)
            MP_F_xR = MP_FxSIN(Xs2, Xmin, Xmax, M, V)
        End Sub

        ''' <summary>
        ''' Builds MP_PHi from the function value on the right edge for DR_Side ≤ 0, otherwise on
        ''' the left edge. It is linear in FS: A·tan(FR) + B·FS.
        ''' </summary>
        Public Sub MP_SetPHI(ByRef LAMDA As Double, ByRef FS As Double)
            If DR_Side <= 0 Then
                MP_PHi = (Sin(anDIR) - LAMDA * MP_F_xR * Cos(anDIR)) * Tan(FR) + (Cos(anDIR) + LAMDA * MP_F_xR * Sin(anDIR)) * FS
            Else
                MP_PHi = (Sin(anDIR) - LAMDA * MP_F_xL * Cos(anDIR)) * Tan(FR) + (Cos(anDIR) + LAMDA * MP_F_xL * Sin(anDIR)) * FS
            End If
        End Sub

        ''' <summary>
        ''' Solves A·tan(FR) + B·FS = 0 for FS, using the same edge and terms as MP_SetPHI, giving
        ''' the FS at which MP_PHi becomes zero. B = 0 gives an infinite or NaN result.
        ''' </summary>
        Public Function MP_FSmin(ByRef LAMDA As Double) As Double
            Dim fsMinimum As Double
            If DR_Side <= 0 Then
                fsMinimum = -(Sin(anDIR) - LAMDA * MP_F_xR * Cos(anDIR)) * Tan(FR) / (Cos(anDIR) + LAMDA * MP_F_xR * Sin(anDIR))
            Else
                fsMinimum = -(Sin(anDIR) - LAMDA * MP_F_xL * Cos(anDIR)) * Tan(FR) / (Cos(anDIR) + LAMDA * MP_F_xL * Sin(anDIR))
            End If
            Return fsMinimum
        End Function

        ''' <summary>
        ''' Same expression as MP_SetPHI but taken at the opposite slice edge, then divided by the
        ''' given earlier MP_PHi value. A zero divisor yields infinity or NaN.
        ''' </summary>
        Public Function MP_SetPSIminus1(ByRef LAMDA As Double, ByRef FS As Double, ByRef PHI_iPrevious As Double) As Double
            Dim psi As Double
            If DR_Side <= 0 Then
                psi = ((Sin(anDIR) - LAMDA * MP_F_xL * Cos(anDIR)) * Tan(FR) + (Cos(anDIR) + LAMDA * MP_F_xL * Sin(anDIR)) * FS) / PHI_iPrevious
            Else
                psi = ((Sin(anDIR) - LAMDA * MP_F_xR * Cos(anDIR)) * Tan(FR) + (Cos(anDIR) + LAMDA * MP_F_xR * Sin(anDIR)) * FS) / PHI_iPrevious
            End If
            Return psi
        End Function

        ''' <summary>
        ''' Base normal force from vertical equilibrium. Mobilized shear (c·L + N·tan(FR))/FS is
        ''' moved onto N, so it appears in both numerator and denominator; FS must be nonzero.
        ''' </summary>
        Public Function MP_CalculateN(ByRef S As SlopeSlice, ByRef LAMDA As Double, ByRef FS As Double) As Double
            Return ((S.UtF + uTwave) * Cos(S.aT) + S.Wn * (1 - S.Az) + S.QsurY + S.FsupY - S.DR_Side * S.TL + S.DR_Side * S.TR - S.UbF * Cos(S.anDIR) - S.c * S.L * Sin(S.anDIR) / FS) / (Cos(S.anDIR) + Tan(S.FR) * Sin(S.anDIR) / FS)
        End Function

        ''' <summary>
        ''' Net moment of the side water forces utL and utR about the mid-elevation of the slice
        ''' base. The sign is reversed when DR_Side &gt; 0.
        ''' </summary>
        Public Function MP_CalculateMXslice(ByRef S As SlopeSlice) As Double
            Dim moment As Double
            Dim midZ As Double = 0.5 * (S.Zs1 + S.Zs2)
            If DR_Side <= 0 Then
                moment = S.utL * (S.Yul - midZ) - S.utR * (S.Yur - midZ)
            Else
                moment = S.utR * (S.Yur - midZ) - S.utL * (S.Yul - midZ)
            End If
            Return moment
        End Function

        ''' <summary>
        ''' Adds a force F at angle AngleRad, acting at (X1, Z1), to the slice's support totals.
        ''' These are sums, so the caller must reset FsupX, FsupY and MFX before a new set of
        ''' forces.
        ''' </summary>
        Public Sub Force_GenerateMomentsForcesToSlices(ByRef F As Double, ByRef X1 As Double, ByRef Z1 As Double, ByRef AngleRad As Double, ByRef DRside As Integer, ByRef GenerateMomentOnSliceB As Boolean)
            FsupY += F * Sin(AngleRad)
            FsupX += F * Cos(AngleRad)
            ' The moment is taken about the base midpoint. Example: F = 10, angle 0, Z1 two above
            ' mid-base and DRside ≤ 0 add −20 to MFX.
            If GenerateMomentOnSliceB Then
                If DRside <= 0 Then
                    MFX += -F * Cos(AngleRad) * (Z1 - (Zs2 + Zs1) * 0.5) + F * Sin(AngleRad) * (X1 - 0.5 * (Xs1 + Xs2))
                Else
                    MFX += F * Cos(AngleRad) * (Z1 - (Zs2 + Zs1) * 0.5) + F * Sin(AngleRad) * (0.5 * (Xs1 + Xs2) - X1)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same as the six-argument overload, but TurnABS adds the component magnitudes to FsupX
        ''' and FsupY. The moment still uses the signed components.
        ''' </summary>
        Public Sub Force_GenerateMomentsForcesToSlices(ByRef F As Double, ByRef X1 As Double, ByRef Z1 As Double, ByRef AngleRad As Double, ByRef DRside As Integer, ByRef GenerateMomentOnSliceB As Boolean, TurnABS As Boolean)
            If TurnABS Then
                FsupY += Abs(F * Sin(AngleRad))
                FsupX += Abs(F * Cos(AngleRad))
                If GenerateMomentOnSliceB Then
                    If DRside <= 0 Then
                        MFX += -F * Cos(AngleRad) * (Z1 - (Zs2 + Zs1) * 0.5) + F * Sin(AngleRad) * (X1 - 0.5 * (Xs1 + Xs2))
                    Else
                        MFX += F * Cos(AngleRad) * (Z1 - (Zs2 + Zs1) * 0.5) + F * Sin(AngleRad) * (0.5 * (Xs1 + Xs2) - X1)
                    End If
                End If
            Else
                FsupY += F * Sin(AngleRad)
                FsupX += F * Cos(AngleRad)
                If GenerateMomentOnSliceB Then
                    If DRside <= 0 Then
                        MFX += -F * Cos(AngleRad) * (Z1 - (Zs2 + Zs1) * 0.5) + F * Sin(AngleRad) * (X1 - 0.5 * (Xs1 + Xs2))
                    Else
                        MFX += F * Cos(AngleRad) * (Z1 - (Zs2 + Zs1) * 0.5) + F * Sin(AngleRad) * (0.5 * (Xs1 + Xs2) - X1)
                    End If
                End If
            End If
        End Sub
    End Class


End Module
