' Draws a graph of pile capacity against elevation beside the pile drawing. The sign of the load
' Fx(MyN) decides between compression and tension. The largest value to show is gathered from the
' capacity arrays, the load, the P-y response and, when enabled, the structural capacities, and is
' rounded into an X range and grid spacing. The axis sits at the pile-head elevation, at the same
' vertical scale as the main graph MyGS. The curves are plotted against elevations along the
' inclined pile, and vertical bars for the load and structural capacities are drawn after L0.
Option Explicit On
Imports System.Drawing.Drawing2D
Imports HorizontalAlignment = System.Windows.Forms.HorizontalAlignment
Imports System.Linq
Imports System.Math
Imports DevExpress.XtraPrinting.Native
Partial Module MOD_PileClass
    Partial Public Class Pile

        Public Sub DrawDepthCapGraph(ByRef MyN As Integer, ByRef g As Graphics, ByVal MyInfo As MODprojectInfo.ProjectInformation, ByRef SCLy As Double, ByRef Ymax As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font, ByRef MyWidth As Integer, ByRef MyGS As MODgraphs.GraphSetting, ByRef DS As MOD_DesignSection.DesignSection)
            Dim MyGraphSettings As MODgraphs.GraphSetting
            Dim Xmin As Double
            ' Any runtime error jumps to L0, which skips the curves but still draws the bars; ZCo
            ' may then be Nothing, which is handled below L0.
            On Error GoTo L0
            Dim PosxLoc As Integer
            Dim PosyLoc As Integer
            Dim Zrev As Double
            Dim MyMax As Double 'maximum value found during depth investigation
            Dim Yaxis() As Double
            Dim MyLabel As String = "Comp. GEO Cap."
            Dim DepthEvaluationCount As Integer 'number of points at which the capacity along the pile was determined
            Dim DepthEvaluation As Integer 'parameter for counting the depths at which the value was investigated 
            Dim ZCo() As Double 'to reverse the Z array to match with the pile 
            Dim MyYaxisData() As Double
            ' A zero or positive Fx(MyN) is treated as compression. MyMax collects the largest
            ' value that must fit on the X axis.
            If MyRes.Fx(MyN) >= 0 Then
                MyMax = Mod_Math.Array_FindMax(MyRes.FdepthCOMP)
                MyMax = Math.Max(MyMax, MyRes.PultGEO(MyN))
                If DrawMyResults(41) Then
                    MyMax = Math.Max(MyMax, Mod_Math.Array_FindMax(MyRes.FdepthCOMP_ULT))
                End If
                MyMax = Math.Max(MyMax, MyRes.Fx(MyN))
            Else 'tension
                MyMax = Mod_Math.Array_FindMax(MyRes.FdepthTEN)
                MyMax = Math.Max(MyMax, MyRes.PultGEOtension(MyN))
                If DrawMyResults(41) Then
                    MyMax = Math.Max(MyMax, Mod_Math.Array_FindMax(MyRes.FdepthTEN_ULT))
                End If
                ' The tension load is negative, so its magnitude is compared.
                MyMax = Math.Max(MyMax, Math.Abs(MyRes.Fx(MyN)))
                MyLabel = "Tension GEO Cap."
            End If
            ' Both the response array and the entry for this load are checked before reading P.
            If Not MyRes.PYresponse Is Nothing Then
                If Not MyRes.PYresponse(MyN).P Is Nothing Then
                    Dim td As Double
                    td = Mod_Math.Array_FindMax(MyRes.PYresponse(MyN).P)
                    MyMax = Math.Max(MyMax, td)
                End If
            End If
            If DrawMyResults(37) Then
                MyMax = Math.Max(MyMax, MyRes.PallSTR(MyN))
            End If
            If DrawMyResults(38) Then
                MyMax = Math.Max(MyMax, MyRes.PultSTR(MyN))
            End If
            ' These starting values are replaced once the unit system and rounding are applied
            ' below.
            MyGraphSettings.Xmax = MyMax
            MyGraphSettings.Xmin = 0
            MyGraphSettings.MajorGridX = 10
            MyGraphSettings.MinorGridX = 5
            ' UnitSystem 1 keeps a 10/5 grid and 2 or more uses 50/10; any other value keeps the
            ' 10/5 defaults set above. Xmin is zero on every path.
            Select Case MyInfo.UnitSystem
                Case 1 'metric
                    Xmin = 0
                    MyGraphSettings.MajorGridX = 10
                    MyGraphSettings.MinorGridX = 5
                Case Is >= 2 'imperial
                    Xmin = 0
                    MyGraphSettings.MajorGridX = 50
                    MyGraphSettings.MinorGridX = 10
            End Select
            ' Xmax is rounded up to the next multiple of the minor spacing, e.g. MyMax 123 with
            ' minor 5: Int(24.6)*5 = 120, which is below 123, so Xmax becomes 125.
            MyGraphSettings.Xmax = Int(MyMax / MyGraphSettings.MinorGridX) * MyGraphSettings.MinorGridX
            If MyGraphSettings.Xmax < MyMax Then MyGraphSettings.Xmax += MyGraphSettings.MinorGridX
            'IF MAX VALUE IS BIGGER THEN 5 MAJOR GRID LINE DOUBLE THE VALUES OF THE MAJOR AND MINOR GRID
            Do While (MyMax - Xmin) / MyGraphSettings.MajorGridX > 5
                MyGraphSettings.MajorGridX *= 2
                MyGraphSettings.MinorGridX *= 2
                ' With Xmin at zero, the test holds, so the Else branch runs and Xmin stays zero.
                If Not -Int(Math.Abs(Xmin / MyGraphSettings.MajorGridX)) * MyGraphSettings.MajorGridX = Xmin Then
                    Xmin = -Int(Math.Abs(Xmin / MyGraphSettings.MajorGridX)) * MyGraphSettings.MajorGridX - MyGraphSettings.MajorGridX
                Else
                    Xmin = -Int(Math.Abs(Xmin / MyGraphSettings.MajorGridX)) * MyGraphSettings.MajorGridX
                End If
                ' MyMax is rounded up to a multiple of the new major spacing so the next loop test
                ' uses the rounded value.
                If Not Int(MyMax / MyGraphSettings.MajorGridX) * MyGraphSettings.MajorGridX = MyMax Then
                    MyMax = Int(MyMax / MyGraphSettings.MajorGridX) * MyGraphSettings.MajorGridX + MyGraphSettings.MajorGridX
                Else
                    MyMax = Int(MyMax / MyGraphSettings.MajorGridX) * MyGraphSettings.MajorGridX
                End If
            Loop
            'RELOCATE THE MAX
            MyGraphSettings.Xmax = (Math.Ceiling(Math.Round((MyGraphSettings.Xmax - MyGraphSettings.Xmin) / MyGraphSettings.MajorGridX, 9)) - (MyGraphSettings.Xmax - MyGraphSettings.Xmin) / MyGraphSettings.MajorGridX) * MyGraphSettings.MajorGridX + MyGraphSettings.Xmax
            MyGraphSettings.XaxisPen = New Pen(Color.Black)
            MyGraphSettings.XaxisPen.Width = 1
            MyGraphSettings.UseAutoScale = False
            MyGraphSettings.MajorGridPenX = New Pen(Color.DarkGray)
            MyGraphSettings.MajorGridPenX.Width = 1
            MyGraphSettings.MajorGridPenY = New Pen(Color.LightGray)
            MyGraphSettings.MajorGridPenY.Width = 1
            MyGraphSettings.MinorGridPenX = New Pen(Color.LightGray)
            MyGraphSettings.MinorGridPenX.Width = 1
            MyGraphSettings.MinorGridPenY = New Pen(Color.DarkGray)
            MyGraphSettings.MinorGridPenY.Width = 1
            MyGraphSettings.LegendLocate = 3
            MyGraphSettings.ShowLegend = True
            MyGraphSettings.TickSizeX = 8
            MyGraphSettings.TickSizeY = 10
            MyGraphSettings.UseMajorGridX = True
            MyGraphSettings.UseMajorGridY = True
            MyGraphSettings.UseMajorTickX = True
            MyGraphSettings.UseMajorTickY = True
            MyGraphSettings.UseMinorGridX = False
            MyGraphSettings.UseMinorGridY = False
            MyGraphSettings.UseMinorTickX = True
            MyGraphSettings.UseMinorTickY = False
            ' Depth axis runs downward, and the Y limits and scale come from the main graph, so
            ' curve elevations line up with the pile drawing.
            MyGraphSettings.ReverseY = True
            MyGraphSettings.Xtitle = MyLabel & MyInfo.UnitF
            MyGraphSettings.ScaleY = SCLy
            MyGraphSettings.UseAutoScale = False
            MyGraphSettings.ReverseX = False
            MyGraphSettings.Ymax = MyGS.Ymax
            MyGraphSettings.Ymin = MyGS.Ymin
            MyGraphSettings.CustomLocateZeroX = True
            ' The main graph's X scale converts the project's right boundary to pixels.
            ' Subtracting 30 pixels and then MyWidth puts the graph's right edge 30 pixels inside
            ' that boundary.
            PosxLoc = Xo + (DS.ProjectInfo.Right - MyGS.Xmin) * MyGS.ScaleX - 30
            PosxLoc -= MyWidth
            ' The pile-head elevation MyPile.Z, measured down from MyInfo.Top, sets the vertical
            ' position of the axis.
            PosyLoc = Yo + (MyInfo.Top - MyPile.Z) * SCLy
            MyGraphSettings.CustomLocation.X = PosxLoc
            MyGraphSettings.CustomLocation.Y = PosyLoc
            ' PosxLoc is converted back into main-graph X units and handed to the tracker calls
            ' below.
            Zrev = MyGS.Xmin + (PosxLoc - Xo) / MyGS.ScaleX 'going back in the depth to adjust the Pultimate GEO value for a rounding issues
            ' This gives pixels per force unit, e.g. a width of 200 over a range of 160 gives
            ' 1.25.
            MyGraphSettings.ScaleX = MyWidth / (MyGraphSettings.Xmax - MyGraphSettings.Xmin)
            If MyRes.Fx(MyN) < 0 Then
                MyGraphSettings.Xtitle = "Tension GEO Cap." & MyInfo.UnitF
            End If
            ' The axis is drawn 20 pixels above the pile head.
            MODgraphs.DrawXAxis(g, PosxLoc, PosyLoc - 20, MyGraphSettings, MyFontTitle, MyFont)
            ' This is the upper index, not a count, so ZCo gets the same bounds as Zdepth.
            DepthEvaluationCount = MyRes.Zdepth.GetUpperBound(0)
            ReDim ZCo(DepthEvaluationCount)
            For DepthEvaluation = 0 To DepthEvaluationCount
                ' Each elevation is the head elevation minus the distance along the pile times the
                ' sine of the angle in degrees. For example, Z 10, Zdepth 4 and Angle 30 give 10 -
                ' 4*0.5 = 8; Angle 90 gives the full depth.
                ZCo(DepthEvaluation) = MyPile.Z - MyRes.Zdepth(DepthEvaluation) * Math.Sin(MyPile.Angle * Math.PI / 180)
            Next
            If MyRes.Fx(MyN) >= 0 Then
                If DrawMyResults(41) Then
                    ' When result 41 is enabled, the ultimate curve is drawn first so the other
                    ' curve lies over it. Each curve is followed by its tracker registration using
                    ' the same settings and Zrev; the last argument is False for compression.
                    Call Draw_NewSingleArrayGraph(g, MyRes.FdepthCOMP_ULT, ZCo, 1, MyGraphSettings, ModMain.DrawResultsSettings(41), MyGraphSettings.ScaleX, PosxLoc, Xo, Yo, False, "", 2, ModMain.DrawResultsSettings(41).MyFillBrush, False, MyGraphSettings, 2, MyFont)
                    Call MOD_PileResultsTracker.PileResultsTracking.SetFromGEOULT(MyN, Me, MyGS, Zrev, Xo, Yo, MyGraphSettings, False)
                End If
                Call Draw_NewSingleArrayGraph(g, MyRes.FdepthCOMP, ZCo, 1, MyGraphSettings, ModMain.DrawResultsSettings(28), MyGraphSettings.ScaleX, PosxLoc, Xo, Yo, False, "", 2, ModMain.DrawResultsSettings(28).MyFillBrush, False, MyGraphSettings, 2, MyFont)
                Call MOD_PileResultsTracker.PileResultsTracking.SetFromGEOALL(MyN, Me, MyGS, Zrev, Xo, Yo, MyGraphSettings, False)
            Else
                If DrawMyResults(41) Then
                    Call Draw_NewSingleArrayGraph(g, MyRes.FdepthTEN_ULT, ZCo, 1, MyGraphSettings, ModMain.DrawResultsSettings(41), MyGraphSettings.ScaleX, PosxLoc, Xo, Yo, False, "", 2, ModMain.DrawResultsSettings(41).MyFillBrush, False, MyGraphSettings, 2, MyFont)
                    ' In the tracker calls, True marks the tension case.
                    Call MOD_PileResultsTracker.PileResultsTracking.SetFromGEOULT(MyN, Me, MyGS, Zrev, Xo, Yo, MyGraphSettings, True)
                End If
                Call Draw_NewSingleArrayGraph(g, MyRes.FdepthTEN, ZCo, 1, MyGraphSettings, ModMain.DrawResultsSettings(28), MyGraphSettings.ScaleX, PosxLoc, Xo, Yo, False, "", 2, ModMain.DrawResultsSettings(28).MyFillBrush, False, MyGraphSettings, 2, MyFont)
                Call MOD_PileResultsTracker.PileResultsTracking.SetFromGEOALL(MyN, Me, MyGS, Zrev, Xo, Yo, MyGraphSettings, True)
            End If
L0:
            ' The two elevations run from the pile head to the tip. If ZCo was never built because
            ' an error occurred earlier, the tip is found from Lfree+Lfix along the pile angle.
            ReDim Yaxis(1)
            ReDim MyYaxisData(1)
            Yaxis(0) = MyPile.Z
            If ZCo Is Nothing Then
                Yaxis(1) = MyPile.Z - (MyPile.Lfree + MyPile.Lfix) * Math.Sin(MyPile.Angle * Math.PI / 180)
            Else
                Yaxis(1) = ZCo(DepthEvaluationCount)
            End If
            If DrawMyResults(26) Then
                ' Two equal values at the head and tip elevations, drawn with the bar flag set,
                ' give a vertical line at constant force.
                MyYaxisData(0) = Math.Abs(MyRes.Fx(MyN)) 'added abs to avoid negative values if a weird column is used
                MyYaxisData(1) = MyYaxisData(0)
                'call draw such that a bar appears
                Call Draw_NewSingleArrayGraph(g, MyYaxisData, Yaxis, 1, MyGraphSettings, ModMain.DrawResultsSettings(26), MyGraphSettings.ScaleX, PosxLoc, Xo, Yo, True, "", 2, Brushes.LightBlue, False, MyGraphSettings, 2, MyFont)
            End If
            'DESIGN SECTIONS
            If DrawMyResults(37) Then
                ' The same two-point arrays are reused for the structural allowable capacity, and
                ' for the ultimate capacity after it.
                MyYaxisData(0) = Math.Abs(MyRes.PallSTR(MyN))
                MyYaxisData(1) = MyYaxisData(0)
                Call Draw_NewSingleArrayGraph(g, MyYaxisData, Yaxis, 1, MyGraphSettings, ModMain.DrawResultsSettings(37), MyGraphSettings.ScaleX, PosxLoc, Xo, Yo, True, "", 2, Brushes.LightBlue, False, MyGraphSettings, 2, MyFont)
            End If
            If DrawMyResults(38) Then
                MyYaxisData(0) = Math.Abs(MyRes.PultSTR(MyN))
                MyYaxisData(1) = MyYaxisData(0)
                Call Draw_NewSingleArrayGraph(g, MyYaxisData, Yaxis, 1, MyGraphSettings, ModMain.DrawResultsSettings(38), MyGraphSettings.ScaleX, PosxLoc, Xo, Yo, True, "", 2, Brushes.LightBlue, False, MyGraphSettings, 2, MyFont)
            End If
        End Sub
    End Class
End Module
