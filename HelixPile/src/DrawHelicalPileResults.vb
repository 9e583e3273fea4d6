' Computes axis ranges and panel widths for the helical pile result plots, draws the
' load-settlement graph, and builds a depth-by-capacity table. Most members are ReturnMaxMin
' routines that scan a StressPoint's PYpileRES array and return a minimum and a maximum through
' ByRef arguments, each starting from zero. Dispatcher routines choose among them by an axis
' option and by the shared ShowGlobalsAxes flag. DrawSettlementPY_GraphOnly asks
' SettlementPY_ReturnYmax for the settlement extent, derives a load extent from the results of
' load case MyN, fills a GraphSetting, and then draws the axes and curve.
' GenerateDepthCapacityTable turns the depth arrays of HelicalPileResults into rounded strings
' under two header rows.
Partial Module MOD_DrawHelicalPileResults

    Partial Public Class DrawHelicalPileResults

        'global variables
        Public Shared ShowGlobalsAxes As Boolean 'false means that it is showing local axes
        '....................................................................................

        Public Shared Sub ReturnMaxMinComb(ByRef MyN As Integer, ByRef MyDXmin As Double, ByRef MyDXmax As Double, ByRef S As StressPoint)

            ' Both bounds start at zero, so the returned range always contains zero. Both bounds
            ' are taken from each element's DxMax. For example, DxMax values of 2 and 5 give a min
            ' of 0 and a max of 5.
            MyDXmin = 0
            MyDXmax = 0

            ' GetUpperBound(0) is -1 for an empty array, so the loop is skipped and 0/0 is
            ' returned. PYpileRES must be allocated, or this line throws.
            For i = 0 To S.PYpileRES.GetUpperBound(0)
                MyDXmax = Math.Max(MyDXmax, S.PYpileRES(i).DxMax)
                MyDXmin = Math.Min(MyDXmin, S.PYpileRES(i).DxMax)
            Next

        End Sub


        ''' <summary>
        ''' Width1 is the space for values drawn horizontally to the right of the pile. Width2 is
        ''' written only when the torque panel is shown; otherwise it keeps the value the caller
        ''' passed in.
        ''' </summary>
        Public Shared Sub SetGraphPositionsFromRight(ByRef DS As DesignSection, _
                                                     ByRef MyGS As GraphSetting, ByRef Width1 As Integer, ByRef Width2 As Integer, _
                                                     ByRef MyDR() As Boolean, ByRef HP As Helical_Pile, ByRef RES As HelicalPileResults)

            ' This is the pixel distance from the first support's X to the project's right edge.
            ' Assigning the Double product to an Integer rounds it to the nearest integer.
            Dim Xstart As Integer = (DS.ProjectInfo.Right - DS.PileSupports(0).X()) * MyGS.ScaleX
            Xstart = Xstart - 120  'I move left 120 pixels
            'I subtract the maximum width to draw values horizontally
            Width1 = Xstart - 40
            ' The floor keeps the panel usable when the pile sits close to the right edge.
            If Width1 < 70 Then Width1 = 70
            ' The first operator is a non-short-circuit And, so DS.IsCalculated is read even when
            ' MyDR(39) is False. The remaining tests stop early on the first False.
            If MyDR(39) And DS.IsCalculated AndAlso HP.IsHelical() AndAlso RES.TorqueIsCalculated Then
                ' The space is split so that 50% and 30% of Xstart, each less 25 pixels, go to the
                ' two panels. For example, Xstart = 380 gives Width1 = 165 and Width2 = 89. Widths
                ' are then raised to at least 70 and 50.
                Width1 = 0.5 * Xstart - 25
                Width2 = 0.3 * Xstart - 25
                If Width1 < 70 Then Width1 = 70
                If Width2 < 50 Then Width2 = 50
            End If

        End Sub
        ''' <summary>
        ''' Draws load P on X against settlement on Y for load case MyN, with the origin at (Xo, Yo)
        ''' and the plot reaching MyWidth and MyHeight. AddYtitle shifts only the X axis upward.
        ''' </summary>
        Public Shared Sub DrawSettlementPY_GraphOnly(ByRef MyN As Integer, ByRef g As Graphics, ByVal MyInfo As ProjectInformation, _
                                                   ByRef Xo As Integer, ByRef Yo As Integer, _
                                                   ByRef MyFontTitle As Font, ByRef MyFont As Font, _
                                                   ByRef MyWidth As Integer, ByRef MyHeight As Integer, _
                                                   ByRef DS As DesignSection, ByVal AddYtitle As Integer, _
                                                   ByRef HP As Helical_Pile, ByRef RES As HelicalPileResults)

            ' Any runtime error jumps to err_, which ends the Sub with no message. Whatever was
            ' already drawn on g stays.
            On Error GoTo err_

            Dim YsetMax As Double = 4 'default
            ' The helper never returns less than 4, so the Y extent is at least 4 settlement
            ' units.
            YsetMax = SettlementPY_ReturnYmax(MyN, DS, RES)

            Dim MyGS As GraphSetting
            Dim XminUser As Double
            Dim RTemp As Double
            Dim YF As Double

            'define xmin and xmax
            'i need to calculate the independent variables

            RTemp = Array_FindMax(RES.PYresponse(MyN).P)

            'define x min and max
            If RES.Fx(MyN) >= 0 Then
                ' For compression, the load extent is the largest of three values: the largest
                ' design compression capacity over depth, the geotechnical ultimate for this case,
                ' and the applied load.
                RTemp = Array_FindMax(RES.FdepthCOMP)
                'relates with Vmax
                RTemp = Math.Max(RTemp, RES.PultGEO(MyN))
                RTemp = Math.Max(RTemp, RES.Fx(MyN))
            Else 'uplift (if Fx is negative, the pile is in tension)
                ' For uplift, the same rule uses tension capacities and the absolute load. For
                ' example, Fx = -120, a FdepthTEN maximum of 90 and a PultGEOtension of 100 give
                ' RTemp = 120.
                RTemp = Array_FindMax(RES.FdepthTEN)
                'relates with Vmax
                RTemp = Math.Max(RTemp, RES.PultGEOtension(MyN))
                RTemp = Math.Max(RTemp, Math.Abs(RES.Fx(MyN)))
            End If

            'define x max
            MyGS.Xmax = RTemp

            'REDUCIENDO LOS INTERVALOS EN X
            MyGS.Xmin = 0
            'define major gridline spacing
            MyGS.MajorGridX = 10

            'define minor gridline spacing
            MyGS.MinorGridX = 5

            'by now, i see user defined
            Dim XminInt As Double

            'change minor grid spacing
            Select Case MyInfo.UnitSystem
                ' Unit system 1 keeps a 10/5 X grid and a Y grid of 1 with minor steps of 0.25.
                Case 1
                    XminUser = 0
                    MyGS.MajorGridX = 10
                    MyGS.MinorGridX = 5
                    MyGS.MinorGridY = 0.25
                    MyGS.MajorGridY = 1
                ' For unit system 2 and above, X starts with a coarser 50/10 grid. The Y major
                ' spacing is scaled by the ratio of the two UnitConvert Dx factors, so the Y grid
                ' adapts to the displacement unit.
                Case Is >= 2
                    XminUser = 0
                    MyGS.MajorGridX = 50
                    MyGS.MinorGridX = 10
                    XminInt = UnitConvert(1).Dx / UnitConvert(MyInfo.UnitSystem - 1).Dx
                    '200 kN with .25 and 1 as grid spacing
                    MyGS.MajorGridY = 2.5 * XminInt
                    MyGS.UseMinorGridY = (0.5 * XminInt <> 0)
            End Select

            ' Xmax is rounded up to the next minor gridline. With RTemp = 137 and minor spacing 5:
            ' Int(27.4) * 5 = 135, which is below 137, so Xmax = 140. The loop below may
            ' widen Xmax to the new major grid.
            MyGS.Xmax = Int(RTemp / MyGS.MinorGridX) * MyGS.MinorGridX
            ' After this line, Xmax is always a whole number of minor steps that is at least
            ' RTemp.
            If MyGS.Xmax < RTemp Then MyGS.Xmax += MyGS.MinorGridX

            ' The major X spacing doubles until the axis holds at most five major intervals. RTemp
            ' is rounded up to a major gridline on each pass. For example, RTemp = 737 with 50/10
            ' spacing goes to 100/20 and then 800, then to 200/40, where 800/200 = 4 ends the
            ' loop. Xmax becomes 800.
            If ((RTemp - XminUser) / MyGS.MajorGridX > 5) Then
                Do Until (RTemp - XminUser) / MyGS.MajorGridX <= 5
                    MyGS.MajorGridX *= 2
                    MyGS.MinorGridX *= 2
                    ' XminUser is snapped down to a non-positive multiple of the major spacing. It
                    ' starts at 0 in both unit branches, so it stays 0 here.
                    If -Int(Math.Abs(XminUser / MyGS.MajorGridX)) * MyGS.MajorGridX <> XminUser Then
                        XminUser = -Int(Math.Abs(XminUser / MyGS.MajorGridX)) * MyGS.MajorGridX - MyGS.MajorGridX
                    Else
                        XminUser = -Int(Math.Abs(XminUser / MyGS.MajorGridX)) * MyGS.MajorGridX
                    End If
                    If Int(RTemp / MyGS.MajorGridX) * MyGS.MajorGridX <> RTemp Then
                        RTemp = Int(RTemp / MyGS.MajorGridX) * MyGS.MajorGridX + MyGS.MajorGridX
                    Else
                        RTemp = Int(RTemp / MyGS.MajorGridX) * MyGS.MajorGridX
                    End If
                Loop
                ' When the loop runs, this replaces the minor-step Xmax from above with the
                ' major-aligned value.
                MyGS.Xmax = RTemp
            End If
            MyGS.XaxisPen = New Pen(Color.Black)
            MyGS.XaxisPen.Width = 1

            MyGS.UseAutoScale = False

            MyGS.MajorGridPenX = New Pen(Color.DarkGray)
            MyGS.MajorGridPenX.Width = 1
            MyGS.MajorGridPenY = New Pen(Color.LightGray)
            MyGS.MajorGridPenY.Width = 1

            MyGS.MinorGridPenX = New Pen(Color.LightGray)
            MyGS.MinorGridPenX.Width = 1
            MyGS.MinorGridPenY = New Pen(Color.DarkGray)
            MyGS.MinorGridPenY.Width = 1

            MyGS.LegendLocate = 3
            MyGS.ShowLegend = True

            MyGS.TickSizeX = 8
            MyGS.TickSizeY = 10

            MyGS.UseMajorGridX = True
            MyGS.UseMajorGridY = True
            MyGS.UseMajorTickX = True
            MyGS.UseMajorTickY = True

            ' Minor X gridlines are off, but minor X ticks stay on. Minor Y gridlines are turned
            ' off here whatever the unit branch set.
            MyGS.UseMinorGridX = False
            MyGS.UseMinorGridY = False
            MyGS.UseMinorTickX = True
            MyGS.UseMinorTickY = False

            MyGS.ReverseY = True 'if it is local system
            MyGS.Xtitle = "Compression load P (" & MyInfo.UnitF & ")"

            'create graph
            YF = (MyHeight - Yo) / YsetMax
            ' This is the pixels per settlement unit. For example, MyHeight = 400, Yo = 100 and
            ' YsetMax = 4 give 75 pixels per unit.
            MyGS.ScaleY = YF

            MyGS.UseAutoScale = False
            MyGS.ReverseX = False
            MyGS.Ymax = YsetMax
            MyGS.Ymin = 0
            ' With CustomLocateZeroX set, the axes are placed at CustomLocation (Xo, Yo) rather
            ' than by automatic layout.
            MyGS.CustomLocateZeroX = True

            MyGS.Ytitle = "Settlement (" & MyInfo.UnitD & ")"

            Dim XIntCenter As Integer = Xo
            Dim YIntCenter As Integer = Yo
            MyGS.CustomLocation.X = XIntCenter
            MyGS.CustomLocation.Y = YIntCenter

            MyGS.ReverseY = False
            ' This is the pixels per load unit across the span from Xo to MyWidth. For example,
            ' MyWidth = 600, Xo = 100 and Xmax = 800 give 0.625. Xmax must exceed Xmin here.
            MyGS.ScaleX = (MyWidth - Xo) / (MyGS.Xmax - MyGS.Xmin)
            DrawXAxis(g, XIntCenter, YIntCenter - AddYtitle, MyGS, MyFontTitle, MyFont)
            DrawYAxis(g, XIntCenter, YIntCenter, MyGS, MyFontTitle, MyFont, 2)

            ' Plots the PYresponse P and y arrays for case MyN, using the scales and origin set
            ' above and the style from DrawResultsSettings(24).
            Draw_NewSingleArrayGraph(g, RES.PYresponse(MyN).P, RES.PYresponse(MyN).y, 1, MyGS, _
                                     DrawResultsSettings(24), MyGS.ScaleX, XIntCenter, _
                                     Xo, YIntCenter, False, "", 2, Brushes.LightBlue, False, MyGS, 2, MyFont)

            Exit Sub
err_:

        End Sub
        ''' <summary>
        ''' This is the largest second y value (y(1)) over all P-Y criteria curves of case MyN,
        ''' starting from 4. If PYcriteria or its PY array is Nothing, the result is 4.
        ''' </summary>
        Public Shared Function SettlementPY_ReturnYmax(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef RES As HelicalPileResults) As Double

            SettlementPY_ReturnYmax = 4 'default
            If RES.PYcriteria IsNot Nothing AndAlso RES.PYcriteria(MyN).PY IsNot Nothing Then
                For i = 0 To RES.PYcriteria(MyN).PY.GetUpperBound(0)
                    SettlementPY_ReturnYmax = Math.Max( _
                    SettlementPY_ReturnYmax, RES.PYcriteria(MyN).PY(i).y(1))
                Next i
            End If

        End Function
        ''' <summary>
        ''' OptAxisType chooses 0 for x-x, 1 for y-y or 2 for the resultant. Any other value leaves
        ''' MyRYmin and MyRYmax as they were passed in. The ShowGlobalsAxes flag is not consulted
        ''' here.
        ''' </summary>
        Public Shared Sub ReturnMaxMinHreact(ByRef MyN As Integer, ByRef MyRYmin As Double, ByRef MyRYmax As Double, ByRef S As StressPoint, ByRef OptAxisType As Integer)

            Select Case OptAxisType
                Case Is = 0 'x-x
                    ReturnMaxMinHreactXX(MyN, MyRYmin, MyRYmax, S)
                Case Is = 1 'y-y
                    ReturnMaxMinHreactYY(MyN, MyRYmin, MyRYmax, S)
                Case Is = 2 'combined
                    ReturnMaxMinHreactComb(MyN, MyRYmin, MyRYmax, S)
            End Select

        End Sub
        Public Shared Sub ReturnMaxMinHreactComb(ByRef MyN As Integer, ByRef MyRYmin As Double, ByRef MyRYmax As Double, ByRef S As StressPoint)

            MyRYmin = 0
            MyRYmax = 0

            ' Each value is the resultant of the two horizontal reactions. For example, 3 and 4
            ' give 5. These values are never negative, and the minimum stays at its initial zero.
            For i = 0 To S.PYpileRES.GetUpperBound(0)
                MyRYmax = Math.Max(MyRYmax, Math.Sqrt(Math.Pow(S.PYpileRES(i).HReaction_XX, 2) + Math.Pow(S.PYpileRES(i).HReaction_YY, 2)))
            Next

        End Sub
        ''' <summary>
        ''' The x-x and y-y options follow ShowGlobalsAxes, choosing global moments when it is True
        ''' and local ones otherwise. The combined option ignores the flag. Unknown OptAxisType
        ''' values leave both outputs unchanged.
        ''' </summary>
        Public Shared Sub ReturnMaxMinMoment(ByRef MyN As Integer, ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S As StressPoint, ByVal OptConsiderCAP As Boolean, ByRef OptAxisType As Integer)

            Select Case OptAxisType
                Case Is = 0 'x-x
                    If ShowGlobalsAxes Then
                        ReturnMaxMinMomentXX_global(MyN, MyMmin, MyMmax, S, OptConsiderCAP)
                    Else
                        ReturnMaxMinMomentXX(MyN, MyMmin, MyMmax, S, OptConsiderCAP)
                    End If
                Case Is = 1 'y-y
                    If ShowGlobalsAxes Then
                        ReturnMaxMinMomentYY_global(MyN, MyMmin, MyMmax, S, OptConsiderCAP)
                    Else
                        ReturnMaxMinMomentYY(MyN, MyMmin, MyMmax, S, OptConsiderCAP)
                    End If
                Case Is = 2 'combined
                    ReturnMaxMinMomentComb(MyN, MyMmin, MyMmax, S, OptConsiderCAP)
            End Select

        End Sub
        Public Shared Sub ReturnMaxMinMomentXX_global(ByRef MyN As Integer, ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S As StressPoint, ByVal OptConsiderCAP As Boolean)

            MyMmin = 0
            MyMmax = 0

            ' Both the top and bottom end moments of every element count toward the range.
            For i = 0 To S.PYpileRES.GetUpperBound(0)
                MyMmax = Math.Max(MyMmax, S.PYpileRES(i).MBOT_XX_global)
                MyMmax = Math.Max(MyMmax, S.PYpileRES(i).MTOP_XX_global)
                MyMmin = Math.Min(MyMmin, S.PYpileRES(i).MBOT_XX_global)
                MyMmin = Math.Min(MyMmin, S.PYpileRES(i).MTOP_XX_global)
            Next

            ' The cap moment widens the range symmetrically, as +McapXX and -McapXX. For example,
            ' pile moments of -10 to 20 with McapXX = 30 give -30 to 30.
            If OptConsiderCAP Then
                For i = 0 To S.PYpileRES.GetUpperBound(0)
                    MyMmax = Math.Max(MyMmax, S.PYpileRES(i).McapXX)
                    MyMmin = Math.Min(MyMmin, -S.PYpileRES(i).McapXX)
                Next

            End If

        End Sub
        Public Shared Sub ReturnMaxMinMomentXX(ByRef MyN As Integer, ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S As StressPoint, ByVal OptConsiderCAP As Boolean)

            MyMmin = 0
            MyMmax = 0

            ' Local-axis counterpart of the global x-x routine above, with the same zero start and
            ' the same symmetric cap rule.
            For i = 0 To S.PYpileRES.GetUpperBound(0)
                MyMmax = Math.Max(MyMmax, S.PYpileRES(i).MBOT_XX)
                MyMmax = Math.Max(MyMmax, S.PYpileRES(i).MTOP_XX)
                MyMmin = Math.Min(MyMmin, S.PYpileRES(i).MBOT_XX)
                MyMmin = Math.Min(MyMmin, S.PYpileRES(i).MTOP_XX)
            Next

            If OptConsiderCAP Then
                For i = 0 To S.PYpileRES.GetUpperBound(0)
                    MyMmax = Math.Max(MyMmax, S.PYpileRES(i).McapXX)
                    MyMmin = Math.Min(MyMmin, -S.PYpileRES(i).McapXX)
                Next

            End If

        End Sub
        ''' <summary>
        ''' Same scan as the x-x routine, but for y-y end moments, with McapYY widening the range on
        ''' both sides.
        ''' </summary>
        Public Shared Sub ReturnMaxMinMomentYY(ByRef MyN As Integer, ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S As StressPoint, ByVal OptConsiderCAP As Boolean)

            MyMmin = 0
            MyMmax = 0

            For i = 0 To S.PYpileRES.GetUpperBound(0)
                MyMmax = Math.Max(MyMmax, S.PYpileRES(i).MBOT_YY)
                MyMmax = Math.Max(MyMmax, S.PYpileRES(i).MTOP_YY)
                MyMmin = Math.Min(MyMmin, S.PYpileRES(i).MBOT_YY)
                MyMmin = Math.Min(MyMmin, S.PYpileRES(i).MTOP_YY)
            Next

            If OptConsiderCAP Then
                For i = 0 To S.PYpileRES.GetUpperBound(0)
                    MyMmax = Math.Max(MyMmax, S.PYpileRES(i).McapYY)
                    MyMmin = Math.Min(MyMmin, -S.PYpileRES(i).McapYY)
                Next

            End If

        End Sub
        ''' <summary>
        ''' Global y-y end moments. The cap contribution reads McapYY, the same field the local y-y
        ''' routine uses.
        ''' </summary>
        Public Shared Sub ReturnMaxMinMomentYY_global(ByRef MyN As Integer, ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S As StressPoint, ByVal OptConsiderCAP As Boolean)

            MyMmin = 0
            MyMmax = 0

            For i = 0 To S.PYpileRES.GetUpperBound(0)
                MyMmax = Math.Max(MyMmax, S.PYpileRES(i).MBOT_YY_global)
                MyMmax = Math.Max(MyMmax, S.PYpileRES(i).MTOP_YY_global)
                MyMmin = Math.Min(MyMmin, S.PYpileRES(i).MBOT_YY_global)
                MyMmin = Math.Min(MyMmin, S.PYpileRES(i).MTOP_YY_global)
            Next

            If OptConsiderCAP Then
                For i = 0 To S.PYpileRES.GetUpperBound(0)
                    MyMmax = Math.Max(MyMmax, S.PYpileRES(i).McapYY)
                    MyMmin = Math.Min(MyMmin, -S.PYpileRES(i).McapYY)
                Next

            End If

        End Sub
        Public Shared Sub ReturnMaxMinMomentComb(ByRef MyN As Integer, ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S As StressPoint, ByVal OptConsiderCAP As Boolean)

            MyMmin = 0
            MyMmax = 0

            ' Combined end moments set only the maximum. The minimum stays at its initial zero
            ' through this loop.
            For i = 0 To S.PYpileRES.GetUpperBound(0)
                MyMmax = Math.Max(MyMmax, S.PYpileRES(i).MBOT_COMB)
                MyMmax = Math.Max(MyMmax, S.PYpileRES(i).MTOP_COMB)
            Next

            If OptConsiderCAP Then
                For i = 0 To S.PYpileRES.GetUpperBound(0)
                    ' The cap term is the resultant of the two cap moments. For example, McapYY =
                    ' 3 and McapXX = 4 give 5.
                    MyMmax = Math.Max(MyMmax, Math.Sqrt(Math.Pow(S.PYpileRES(i).McapYY, 2) + Math.Pow(S.PYpileRES(i).McapXX, 2)))
                    MyMmin = Math.Min(MyMmin, MyMmax)
                Next

            End If

        End Sub
        ''' <summary>
        ''' The routine is selected by the same rules as ReturnMaxMinMoment: x-x and y-y follow
        ''' ShowGlobalsAxes, the combined option ignores it, and unknown values leave the outputs
        ''' unchanged.
        ''' </summary>
        Public Shared Sub ReturnMaxMinShear(ByRef MyN As Integer, ByRef MyVmin As Double, ByRef MyVmax As Double, ByRef S As StressPoint, ByRef OptAxisType As Integer)

            Select Case OptAxisType
                Case Is = 0 'x-x
                    If ShowGlobalsAxes Then
                        ReturnMaxMinShearXX_global(MyN, MyVmin, MyVmax, S)
                    Else
                        ReturnMaxMinShearXX(MyN, MyVmin, MyVmax, S)
                    End If
                Case Is = 1 'y-y
                    If ShowGlobalsAxes Then
                        ReturnMaxMinShearYY_global(MyN, MyVmin, MyVmax, S)
                    Else
                        ReturnMaxMinShearYY(MyN, MyVmin, MyVmax, S)
                    End If
                Case Is = 2 'combined
                    ReturnMaxMinShearComb(MyN, MyVmin, MyVmax, S)
            End Select

        End Sub
        Public Shared Sub ReturnMaxMinShearComb(ByRef MyN As Integer, ByRef MyVmin As Double, ByRef MyVmax As Double, ByRef S As StressPoint)

            MyVmin = 0
            MyVmax = 0

            ' Only the maximum is tracked. The minimum stays zero for the combined shear.
            For i = 0 To S.PYpileRES.GetUpperBound(0)
                MyVmax = Math.Max(MyVmax, S.PYpileRES(i).VBOT_COMB)
                MyVmax = Math.Max(MyVmax, S.PYpileRES(i).VTOP_COMB)
            Next

        End Sub
        Public Shared Sub ReturnMaxMinShearXX(ByRef MyN As Integer, ByRef MyVmin As Double, ByRef MyVmax As Double, ByRef S As StressPoint)

            MyVmin = 0
            MyVmax = 0

            ' The top and bottom shears of every element count, and signed values allow a negative
            ' minimum.
            For i = 0 To S.PYpileRES.GetUpperBound(0)
                MyVmax = Math.Max(MyVmax, S.PYpileRES(i).VBOT_XX)
                MyVmax = Math.Max(MyVmax, S.PYpileRES(i).VTOP_XX)
                MyVmin = Math.Min(MyVmin, S.PYpileRES(i).VBOT_XX)
                MyVmin = Math.Min(MyVmin, S.PYpileRES(i).VTOP_XX)
            Next

        End Sub
        Public Shared Sub ReturnMaxMinShearYY(ByRef MyN As Integer, ByRef MyVmin As Double, ByRef MyVmax As Double, ByRef S As StressPoint)

            MyVmin = 0
            MyVmax = 0

            ' Same scan as the x-x routine, using the y-y top and bottom shears.
            For i = 0 To S.PYpileRES.GetUpperBound(0)
                MyVmax = Math.Max(MyVmax, S.PYpileRES(i).VBOT_YY)
                MyVmax = Math.Max(MyVmax, S.PYpileRES(i).VTOP_YY)
                MyVmin = Math.Min(MyVmin, S.PYpileRES(i).VBOT_YY)
                MyVmin = Math.Min(MyVmin, S.PYpileRES(i).VTOP_YY)
            Next

        End Sub
        Public Shared Sub ReturnMaxMinShearXX_global(ByRef MyN As Integer, ByRef MyVmin As Double, ByRef MyVmax As Double, ByRef S As StressPoint)

            MyVmin = 0
            MyVmax = 0

            ' Global-axis x-x shears, chosen by ReturnMaxMinShear when ShowGlobalsAxes is True.
            For i = 0 To S.PYpileRES.GetUpperBound(0)
                MyVmax = Math.Max(MyVmax, S.PYpileRES(i).VBOT_XX_global)
                MyVmax = Math.Max(MyVmax, S.PYpileRES(i).VTOP_XX_global)
                MyVmin = Math.Min(MyVmin, S.PYpileRES(i).VBOT_XX_global)
                MyVmin = Math.Min(MyVmin, S.PYpileRES(i).VTOP_XX_global)
            Next

        End Sub
        Public Shared Sub ReturnMaxMinShearYY_global(ByRef MyN As Integer, ByRef MyVmin As Double, ByRef MyVmax As Double, ByRef S As StressPoint)

            MyVmin = 0
            MyVmax = 0

            ' Global-axis y-y shears, chosen by ReturnMaxMinShear when ShowGlobalsAxes is True.
            For i = 0 To S.PYpileRES.GetUpperBound(0)
                MyVmax = Math.Max(MyVmax, S.PYpileRES(i).VBOT_YY_global)
                MyVmax = Math.Max(MyVmax, S.PYpileRES(i).VTOP_YY_global)
                MyVmin = Math.Min(MyVmin, S.PYpileRES(i).VBOT_YY_global)
                MyVmin = Math.Min(MyVmin, S.PYpileRES(i).VTOP_YY_global)
            Next

        End Sub
        Public Shared Sub ReturnMaxMinDX(ByRef MyN As Integer, ByRef MyDXmin As Double, ByRef MyDXmax As Double, ByRef S As StressPoint)

            MyDXmin = 0
            MyDXmax = 0

            ' The range of the DX values, with zero always included. For example, DX values of
            ' -0.2 and 0.5 give -0.2 to 0.5.
            For i = 0 To S.PYpileRES.GetUpperBound(0)
                MyDXmax = Math.Max(MyDXmax, S.PYpileRES(i).DX)
                MyDXmin = Math.Min(MyDXmin, S.PYpileRES(i).DX)
            Next

        End Sub
        Public Shared Sub ReturnMaxMinDZ(ByRef MyN As Integer, ByRef MyDXmin As Double, ByRef MyDXmax As Double, ByRef S As StressPoint)

            MyDXmin = 0
            MyDXmax = 0

            ' Same scan for DZ. The output arguments keep the DX names.
            For i = 0 To S.PYpileRES.GetUpperBound(0)
                MyDXmax = Math.Max(MyDXmax, S.PYpileRES(i).DZ)
                MyDXmin = Math.Min(MyDXmin, S.PYpileRES(i).DZ)
            Next

        End Sub
        Public Shared Sub ReturnMaxMinRX(ByRef MyN As Integer, ByRef MyDXmin As Double, ByRef MyDXmax As Double, ByRef S As StressPoint)

            MyDXmin = 0
            MyDXmax = 0

            ' Same scan for the RX value of each element.
            For i = 0 To S.PYpileRES.GetUpperBound(0)
                MyDXmax = Math.Max(MyDXmax, S.PYpileRES(i).RX)
                MyDXmin = Math.Min(MyDXmin, S.PYpileRES(i).RX)
            Next

        End Sub
        Public Shared Sub ReturnMaxMinRY(ByRef MyN As Integer, ByRef MyDXmin As Double, ByRef MyDXmax As Double, ByRef S As StressPoint)

            MyDXmin = 0
            MyDXmax = 0

            ' Same scan for the RY value of each element.
            For i = 0 To S.PYpileRES.GetUpperBound(0)
                MyDXmax = Math.Max(MyDXmax, S.PYpileRES(i).RY)
                MyDXmin = Math.Min(MyDXmin, S.PYpileRES(i).RY)
            Next

        End Sub
        Public Shared Sub ReturnMaxMinCombR(ByRef MyN As Integer, ByRef MyDXmin As Double, ByRef MyDXmax As Double, ByRef S As StressPoint)

            MyDXmin = 0
            MyDXmax = 0

            ' This is the resultant of RX and RY. For example, 0.003 and 0.004 give 0.005. Because
            ' it is never negative, the minimum on the next line stays at zero.
            For i = 0 To S.PYpileRES.GetUpperBound(0)
                MyDXmax = Math.Max(MyDXmax, Math.Sqrt(Math.Pow(S.PYpileRES(i).RX, 2) + Math.Pow(S.PYpileRES(i).RY, 2)))
                MyDXmin = Math.Min(MyDXmin, Math.Sqrt(Math.Pow(S.PYpileRES(i).RX, 2) + Math.Pow(S.PYpileRES(i).RY, 2)))

            Next
        End Sub
        Public Shared Sub ReturnMaxMinDY(ByRef MyN As Integer, ByRef MyDXmin As Double, ByRef MyDXmax As Double, ByRef S As StressPoint)

            MyDXmin = 0
            MyDXmax = 0

            ' Same scan for DY, with zero as the starting bound.
            For i = 0 To S.PYpileRES.GetUpperBound(0)
                MyDXmax = Math.Max(MyDXmax, S.PYpileRES(i).DY)
                MyDXmin = Math.Min(MyDXmin, S.PYpileRES(i).DY)
            Next

        End Sub
        ''' <summary>
        ''' S is indexed as (column, row). Rows 0 and 1 hold the title and the unit, and data starts
        ''' at row 2. FdepthCOMP, FdepthCOMP_ULT, FdepthTEN and FdepthTEN_ULT must each have at
        ''' least as many elements as Zdepth.
        ''' </summary>
        Public Shared Sub GenerateDepthCapacityTable(ByRef S(,) As String, ByRef HP As Helical_Pile, ByRef RES As HelicalPileResults)

            ' S is cleared first, so a call with no depth data returns Nothing rather than an old
            ' table.
            S = Nothing

            If RES.Zdepth Is Nothing Then Exit Sub

            Dim jmax As Integer = RES.Zdepth.GetUpperBound(0)
            ' The two extra rows are for the headers. For example, five depths (upper bound 4)
            ' give rows 0 to 6.
            jmax = jmax + 2
            ' Helical piles get a sixth column, index 5, for estimated torque.
            If HP.IsHelical() Then
                ReDim S(5, jmax)
            Else
                ReDim S(4, jmax)
            End If
            Dim jentry As Integer = 0

            S(0, jentry) = "Z"
            S(0, jentry + 1) = "(" & MOD_3D_Project.GeneralInfo().UnitL & ")"

            S(1, jentry) = "Q.Comp.Des"
            S(1, jentry + 1) = "(" & MOD_3D_Project.GeneralInfo().UnitF & ")"

            S(2, jentry) = "Q.Comp.Ult"
            S(2, jentry + 1) = "(" & MOD_3D_Project.GeneralInfo().UnitF & ")"

            S(3, jentry) = "Q.Tension.Des"
            S(3, jentry + 1) = "(" & MOD_3D_Project.GeneralInfo().UnitF & ")"

            S(4, jentry) = "Q.Tension.Ult"
            S(4, jentry + 1) = "(" & MOD_3D_Project.GeneralInfo().UnitF & ")"

            Dim Ttemp As Double 'actual torque
            Dim OptInterpolation As Integer
            Dim i As Integer
            If HP.IsHelical Then

                S(5, jentry) = "Est. Torque"
                S(5, jentry + 1) = "(" & MOD_3D_Project.GeneralInfo().UnitM & ")"
                For i = 0 To RES.Zdepth.GetUpperBound(0)

                    jentry = i + 2

                    ' The numbers are rounded and then stored as strings through implicit
                    ' conversion. Depth keeps 3 decimals, and forces use the project's RoundF
                    ' setting.
                    S(0, jentry) = Math.Round(RES.Zdepth(i), 3)
                    S(1, jentry) = Math.Round(RES.FdepthCOMP(i), Project3D.GeneralInfo.RoundF)
                    S(2, jentry) = Math.Round(RES.FdepthCOMP_ULT(i), Project3D.GeneralInfo.RoundF)
                    S(3, jentry) = Math.Round(RES.FdepthTEN(i), Project3D.GeneralInfo.RoundF)
                    S(4, jentry) = Math.Round(RES.FdepthTEN_ULT(i), Project3D.GeneralInfo.RoundF)
                    'torque 
                    OptInterpolation = 0
                    ' Torque is looked up at this depth from the Ztorque/TtorqueCalc curve. When
                    ' Find_VALatX returns False, the cell reads "N/A" instead of a number.
                    If Find_VALatX(RES.Ztorque, RES.TtorqueCalc, RES.Zdepth(i), Ttemp, OptInterpolation) Then
                        S(5, jentry) = Math.Round(Ttemp, Project3D.GeneralInfo.RoundM)
                    Else
                        S(5, jentry) = "N/A"
                    End If

                Next i

            Else

                ' A non-helical pile fills the same five columns, with no torque lookup.
                For i = 0 To RES.Zdepth.GetUpperBound(0)

                    jentry = i + 2

                    S(0, jentry) = Math.Round(RES.Zdepth(i), 3)
                    S(1, jentry) = Math.Round(RES.FdepthCOMP(i), Project3D.GeneralInfo.RoundF)
                    S(2, jentry) = Math.Round(RES.FdepthCOMP_ULT(i), Project3D.GeneralInfo.RoundF)
                    S(3, jentry) = Math.Round(RES.FdepthTEN(i), Project3D.GeneralInfo.RoundF)
                    S(4, jentry) = Math.Round(RES.FdepthTEN_ULT(i), Project3D.GeneralInfo.RoundF)

                Next i

            End If

        End Sub
        ''' <summary>
        ''' The signed x-x horizontal reaction range over all elements, with zero always included.
        ''' </summary>
        Public Shared Sub ReturnMaxMinHreactXX(ByRef MyN As Integer, _
                                          ByRef MyRYmin As Double, ByRef MyRYmax As Double, _
                                          ByRef S As StressPoint)

            MyRYmin = 0
            MyRYmax = 0
            For j = 0 To S.PYpileRES.GetUpperBound(0)
                MyRYmax = Math.Max(MyRYmax, S.PYpileRES(j).HReaction_XX)
                MyRYmin = Math.Min(MyRYmin, S.PYpileRES(j).HReaction_XX)
            Next
        End Sub
        ''' <summary>
        ''' The signed y-y horizontal reaction range over all elements, with zero always included.
        ''' </summary>
        Public Shared Sub ReturnMaxMinHreactYY(ByRef MyN As Integer, _
                                           ByRef MyRYmin As Double, ByRef MyRYmax As Double, _
                                           ByRef S As StressPoint)

            MyRYmin = 0
            MyRYmax = 0
            For j = 0 To S.PYpileRES.GetUpperBound(0)
                MyRYmax = Math.Max(MyRYmax, S.PYpileRES(j).HReaction_YY)
                MyRYmin = Math.Min(MyRYmin, S.PYpileRES(j).HReaction_YY)
            Next
        End Sub

    End Class

End Module
