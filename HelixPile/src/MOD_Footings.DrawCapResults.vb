' Draws result diagrams for a footing cap along a horizontal cut at a given y. It also builds a
' strip summary table, shares strip envelopes and reinforcement between footings, and sets up
' perimeter side-wall stations. Each Draw method asks ReturnListOfIntersectsAtY where the cut
' crosses the outline and samples a result getter at evenly spaced x inside each crossing pair. It
' drops NaN samples and hands the rest to Draw_Along_Points, which turns the values into a filled
' polygon against a pixel baseline and can label the extremes. The getters come from
' SlabResults(MyN) for a single foundation, otherwise from the first foundation slab of the
' current design section's systematic model. The strip routines pair the strips of two footings by
' index.
Partial Module MOD_Footings
    Partial Class Footing

        ''' <summary>
        ''' Plots the moment returned by getM22slabValue along the line y = yAVE. The graphics and
        ''' scale arguments are passed unchanged to Draw_Along_Points, which fixes the pixel
        ''' mapping. Nothing is drawn when the cut misses the outline.
        ''' </summary>
        Public Sub DrawCapMomentYY(ByRef MyN As Integer, ByRef yAVE As Double,
                                       ByRef g As Drawing.Graphics,
                                       ByRef Xo As Double, ByRef Yo As Double,
                                       ByRef MyG As GraphSetting,
                                       ByRef SCL As Double, ByRef yDrawPixel As Integer,
                                       ByRef myfillbrush As Drawing.Brush,
                                       ByRef MyPen As Drawing.Pen,
                                           ByRef ShowMinMaxB As Boolean)

            Dim xINTER As List(Of Double) = New List(Of Double)
            xINTER = ReturnListOfIntersectsAtY(yAVE)

            If xINTER.Count = 0 Then Exit Sub

            ' Sampling step in model length units. The real spacing is adjusted per span so that
            ' samples land exactly on both ends.
            Dim dX As Double = 0.5
            Dim MyUnit As String = GeneralInfo.UnitM & "/" & GeneralInfo.UnitL
            Dim j As Integer
            ' Intersections are used as entry/exit pairs (i, i + 1) of the cut line with the
            ' outline; an unpaired last entry is skipped. A concave outline gives several pairs,
            ' and each one is drawn as a separate diagram.
            For i = 0 To xINTER.Count - 2 Step 2
                Dim x1 As List(Of Double) = New List(Of Double)
                Dim valI As List(Of Double) = New List(Of Double)
                ' Assigning the Double quotient to an Integer rounds it. A span of 3.1 gives 6.2,
                ' so nn = 6. A span of 0.4 gives 1, which is raised to 2 on the next line, so even
                ' a short span gets three samples (j = 0..nn).
                Dim nn As Integer = ((xINTER(i + 1) - xINTER(i)) / dX)
                nn = Math.Max(nn, 2)
                For j = 0 To nn
                    ' The spacing is span / nn, not dX, so j = 0 and j = nn hit the two
                    ' intersections exactly. With span 3.1 and nn 6 the step is about 0.517.
                    Dim x11 As Double = xINTER(i) + j * (xINTER(i + 1) - xINTER(i)) / nn
                    Dim valU As Double
                    ' MyN only matters in the single-foundation branch. Otherwise the first
                    ' foundation slab of the active design section supplies the values, each
                    ' evaluated at its own zc.
                    If DesignSections(ModMain.nDesignSection).ModelType = ModelTypeENUM.SingleFoundation Then
                        With SlabResults(MyN)
                            valU = SlabResults(MyN).getM22slabValue(x11, yAVE, SlabResults(MyN).zc)
                        End With
                    Else
                        With DesignSections(ModMain.nDesignSection).systematicFEMmodel.foundations(0).slab
                            valU = .getM22slabValue(x11, yAVE, DesignSections(ModMain.nDesignSection).systematicFEMmodel.foundations(0).slab.zc)
                        End With
                    End If
                    ' NaN samples are dropped, not plotted, and the kept points on either side are
                    ' joined directly. A NaN run in the middle of a span therefore becomes a
                    ' straight line across the gap.
                    If Not Double.IsNaN(valU) Then
                        x1.Add(x11)
                        valI.Add(valU)
                    End If
                Next
                ' Draw_Along_Points reads the first element and needs two points to form a line,
                ' so a span with fewer valid samples is skipped.
                If x1.Count > 1 Then
                    Draw_Along_Points(g, yDrawPixel, x1, valI, MyG, SCL, Xo, Yo, myfillbrush, MyPen, 0, MyUnit, ShowMinMaxB, Project3D.GeneralInfo.RoundM)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Same sampling and drawing as DrawCapMomentYY, but it uses getUzGslabValue and the unit
        ''' label GeneralInfo.UnitD.
        ''' </summary>
        Public Sub DrawCapSettlement(ByRef MyN As Integer, ByRef yAVE As Double,
                                       ByRef g As Drawing.Graphics,
                                       ByRef Xo As Double, ByRef Yo As Double,
                                       ByRef MyG As GraphSetting,
                                       ByRef SCL As Double, ByRef yDrawPixel As Integer,
                                       ByRef myfillbrush As Drawing.Brush,
                                       ByRef MyPen As Drawing.Pen,
                                           ByRef ShowMinMaxB As Boolean)

            Dim xINTER As List(Of Double) = New List(Of Double)
            xINTER = ReturnListOfIntersectsAtY(yAVE)

            If xINTER.Count = 0 Then Exit Sub

            Dim dX As Double = 0.5
            Dim MyUnit As String = GeneralInfo.UnitD
            Dim j As Integer
            For i = 0 To xINTER.Count - 2 Step 2
                Dim x1 As List(Of Double) = New List(Of Double)
                Dim valI As List(Of Double) = New List(Of Double)
                Dim nn As Integer = ((xINTER(i + 1) - xINTER(i)) / dX)
                nn = Math.Max(nn, 2)
                For j = 0 To nn
                    Dim x11 As Double = xINTER(i) + j * (xINTER(i + 1) - xINTER(i)) / nn
                    Dim valU As Double
                    If DesignSections(ModMain.nDesignSection).ModelType = ModelTypeENUM.SingleFoundation Then
                        With SlabResults(MyN)
                            valU = SlabResults(MyN).getUzGslabValue(x11, yAVE, SlabResults(MyN).zc)
                        End With
                    Else
                        With DesignSections(ModMain.nDesignSection).systematicFEMmodel.foundations(0).slab
                            valU = .getUzGslabValue(x11, yAVE, DesignSections(ModMain.nDesignSection).systematicFEMmodel.foundations(0).slab.zc)
                        End With
                    End If
                    If Not Double.IsNaN(valU) Then
                        x1.Add(x11)
                        valI.Add(valU)
                    End If
                Next
                If x1.Count > 1 Then
                    Draw_Along_Points(g, yDrawPixel, x1, valI, MyG, SCL, Xo, Yo, myfillbrush, MyPen, 0, MyUnit, ShowMinMaxB, Project3D.GeneralInfo.RoundM)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Same as DrawCapMomentYY, but it uses getQ1slabValue and labels the values in force per
        ''' length.
        ''' </summary>
        Public Sub DrawCapShearXX(ByRef MyN As Integer, ByRef yAVE As Double,
                                       ByRef g As Drawing.Graphics,
                                       ByRef Xo As Double, ByRef Yo As Double,
                                       ByRef MyG As GraphSetting,
                                       ByRef SCL As Double, ByRef yDrawPixel As Integer,
                                       ByRef myfillbrush As Drawing.Brush,
                                       ByRef MyPen As Drawing.Pen,
                                          ByRef ShowMinMaxB As Boolean)

            Dim xINTER As List(Of Double) = New List(Of Double)
            xINTER = ReturnListOfIntersectsAtY(yAVE)

            If xINTER.Count = 0 Then Exit Sub

            Dim dX As Double = 0.5
            Dim MyUnit As String = GeneralInfo.UnitF & "/" & GeneralInfo.UnitL
            Dim j As Integer
            For i = 0 To xINTER.Count - 2 Step 2
                Dim x1 As List(Of Double) = New List(Of Double)
                Dim valI As List(Of Double) = New List(Of Double)
                Dim nn As Integer = ((xINTER(i + 1) - xINTER(i)) / dX)
                nn = Math.Max(nn, 2)
                For j = 0 To nn
                    Dim x11 As Double = xINTER(i) + j * (xINTER(i + 1) - xINTER(i)) / nn
                    Dim valU As Double
                    If DesignSections(ModMain.nDesignSection).ModelType = ModelTypeENUM.SingleFoundation Then
                        With SlabResults(MyN)
                            valU = .getQ1slabValue(x11, yAVE, SlabResults(MyN).zc)
                        End With
                    Else
                        With DesignSections(ModMain.nDesignSection).systematicFEMmodel.foundations(0).slab
                            valU = .getQ1slabValue(x11, yAVE, DesignSections(ModMain.nDesignSection).systematicFEMmodel.foundations(0).slab.zc)
                        End With
                    End If
                    If Not Double.IsNaN(valU) Then
                        x1.Add(x11)
                        valI.Add(valU)
                    End If
                Next
                If x1.Count > 1 Then
                    Draw_Along_Points(g, yDrawPixel, x1, valI, MyG, SCL, Xo, Yo, myfillbrush, MyPen, 0, MyUnit, ShowMinMaxB, Project3D.GeneralInfo.RoundM)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Same as DrawCapShearXX, but it uses getQ2slabValue.
        ''' </summary>
        Public Sub DrawCapShearYY(ByRef MyN As Integer, ByRef yAVE As Double,
                                       ByRef g As Drawing.Graphics,
                                       ByRef Xo As Double, ByRef Yo As Double,
                                       ByRef MyG As GraphSetting,
                                       ByRef SCL As Double, ByRef yDrawPixel As Integer,
                                       ByRef myfillbrush As Drawing.Brush,
                                       ByRef MyPen As Drawing.Pen,
                                          ByRef ShowMinMaxB As Boolean)

            Dim xINTER As List(Of Double) = New List(Of Double)
            xINTER = ReturnListOfIntersectsAtY(yAVE)

            If xINTER.Count = 0 Then Exit Sub

            Dim dX As Double = 0.5
            Dim MyUnit As String = GeneralInfo.UnitF & "/" & GeneralInfo.UnitL
            Dim j As Integer
            For i = 0 To xINTER.Count - 2 Step 2
                Dim x1 As List(Of Double) = New List(Of Double)
                Dim valI As List(Of Double) = New List(Of Double)
                Dim nn As Integer = ((xINTER(i + 1) - xINTER(i)) / dX)
                nn = Math.Max(nn, 2)
                For j = 0 To nn
                    Dim x11 As Double = xINTER(i) + j * (xINTER(i + 1) - xINTER(i)) / nn
                    Dim valU As Double
                    If DesignSections(ModMain.nDesignSection).ModelType = ModelTypeENUM.SingleFoundation Then
                        With SlabResults(MyN)
                            valU = .getQ2slabValue(x11, yAVE, SlabResults(MyN).zc)
                        End With
                    Else
                        With DesignSections(ModMain.nDesignSection).systematicFEMmodel.foundations(0).slab
                            valU = .getQ2slabValue(x11, yAVE, DesignSections(ModMain.nDesignSection).systematicFEMmodel.foundations(0).slab.zc)
                        End With
                    End If
                    If Not Double.IsNaN(valU) Then
                        x1.Add(x11)
                        valI.Add(valU)
                    End If
                Next
                If x1.Count > 1 Then
                    Draw_Along_Points(g, yDrawPixel, x1, valI, MyG, SCL, Xo, Yo, myfillbrush, MyPen, 0, MyUnit, ShowMinMaxB, Project3D.GeneralInfo.RoundM)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Same sampling as the other cap plots, but the values always come from
        ''' CapMeshResults(MyN).getReactionslabValue. There is no zc argument and no branch on model
        ''' type, and the label is GeneralInfo.UnitS.
        ''' </summary>
        Public Sub DrawCapBasePressures(ByRef MyN As Integer, ByRef yAVE As Double,
                                               ByRef g As Drawing.Graphics,
                                               ByRef Xo As Double, ByRef Yo As Double,
                                               ByRef MyG As GraphSetting,
                                               ByRef SCL As Double, ByRef yDrawPixel As Integer,
                                               ByRef myfillbrush As Drawing.Brush,
                                               ByRef MyPen As Drawing.Pen,
                                           ByRef ShowMinMaxB As Boolean)

            Dim xINTER As List(Of Double) = New List(Of Double)
            xINTER = ReturnListOfIntersectsAtY(yAVE)

            If xINTER.Count = 0 Then Exit Sub

            Dim dX As Double = 0.5
            Dim MyUnit As String = GeneralInfo.UnitS

            Dim j As Integer
            For i = 0 To xINTER.Count - 2 Step 2
                Dim x1 As List(Of Double) = New List(Of Double)
                Dim valI As List(Of Double) = New List(Of Double)
                Dim nn As Integer = ((xINTER(i + 1) - xINTER(i)) / dX)
                nn = Math.Max(nn, 2)
                For j = 0 To nn
                    Dim x11 As Double = xINTER(i) + j * (xINTER(i + 1) - xINTER(i)) / nn
                    Dim valU As Double = CapMeshResults(MyN).getReactionslabValue(x11, yAVE)
                    If Not Double.IsNaN(valU) Then
                        x1.Add(x11)
                        valI.Add(valU)
                    End If
                Next
                If x1.Count > 1 Then
                    Draw_Along_Points(g, yDrawPixel, x1, valI, MyG, SCL, Xo, Yo, myfillbrush, MyPen, 0, MyUnit, ShowMinMaxB, Project3D.GeneralInfo.RoundM)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Draws one result diagram. Each value becomes a vertex offset from the baseline row
        ''' yPixel, and the vertices are closed against that baseline into a filled, outlined
        ''' polygon. When Show_MinMaxB is set, the most negative and most positive values get text
        ''' labels. x1 and valI are read as pairs by index. Only MyFillBrush.Color is used; the fill
        ''' goes through a separate brush whose colour comes from ReturnColor.
        ''' </summary>
        Public Shared Sub Draw_Along_Points(ByRef g As Drawing.Graphics, ByRef yPixel As Integer,
                                            ByRef x1 As List(Of Double), ByRef valI As List(Of Double),
                                            ByVal MyG As GraphSetting,
                                            ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double,
                                            ByRef MyFillBrush As Drawing.SolidBrush, ByVal MyPen As System.Drawing.Pen,
                                            ByRef Offset As Double, ByVal MyUnit As String,
                                            ByRef Show_MinMaxB As Boolean, ByRef iRound As Integer
                                   )
            Dim MyFont As Drawing.Font = New Drawing.Font("Arial", 8, FontStyle.Regular)
            Dim myPixel, ipixel, myXpixel, iXpixel, myYpixel, iYpixel As Integer
            Dim PixelREF As System.Drawing.SolidBrush = New Drawing.SolidBrush(Color.Black)
            Dim MyPen1 As System.Drawing.SolidBrush = New Drawing.SolidBrush(Color.Black)
            ' ScaleX maps model x to pixels. ScaleY only scales Offset, while the values
            ' themselves are scaled by SCLDraw.
            Dim scx As Double = MyG.ScaleX
            Dim scy As Double = MyG.ScaleY

            Dim gPDF As System.Drawing.Drawing2D.GraphicsPath = New Drawing.Drawing2D.GraphicsPath
            ' Both extremes are seeded through Min/Max with 0 below. A diagram that never goes
            ' negative leaves valMIN at 0 and draws no minimum label, and the same holds for the
            ' maximum.
            Dim valMIN As Double
            Dim valMAX As Double
            Dim iMIN As Integer = 0
            Dim iMax As Integer = 0

            ' Any exception inside this block ends the drawing silently. With an empty valI the
            ' first index throws before the extremes are set, so they stay 0 and no label follows.
            Try
                myPixel = valI.Count - 1
                ipixel = 0
                ' Screen y grows downward, so a positive value is drawn above the baseline. With
                ' yPixel 300, value 10, SCLDraw 2 and Offset 0, the vertex lands on row 280.
                ' Assigning to the Integer variables rounds the pixel position.
                myYpixel = yPixel - valI(ipixel) * SCLDraw + Offset * scy
                myXpixel = Xo + (x1(ipixel) - MyG.Xmin) * scx
                ' Seeding from index 0 keeps iMIN and iMax valid indices even when no later value
                ' beats the seed.
                valMIN = Math.Min(valI(ipixel), 0)
                valMAX = Math.Max(valI(ipixel), 0)
                ' Each pass adds the segment from the previous vertex to this one and then updates
                ' the extremes. The strict comparisons keep the first index when several samples
                ' share the extreme value.
                For ipixel = 1 To myPixel
                    iYpixel = yPixel - valI(ipixel) * SCLDraw + Offset * scy
                    iXpixel = Xo + (x1(ipixel) - MyG.Xmin) * scx
                    gPDF.AddLine(myXpixel, myYpixel, iXpixel, iYpixel)
                    If valI(ipixel) > valMAX Then
                        iMax = ipixel
                        valMAX = valI(ipixel)
                    End If
                    If valI(ipixel) < valMIN Then
                        iMIN = ipixel
                        valMIN = valI(ipixel)
                    End If
                    myXpixel = iXpixel
                    myYpixel = iYpixel
                Next
                ' These steps close the outline. A segment joins the last vertex to the baseline,
                ' the baseline then runs back under the first sample, and CloseFigure adds the
                ' final rise to the first vertex. The fill therefore covers the area between the
                ' curve and the baseline.
                ipixel = myPixel
                iYpixel = yPixel
                iXpixel = Xo + (x1(ipixel) - MyG.Xmin) * scx
                gPDF.AddLine(iXpixel, iYpixel, myXpixel, myYpixel)

                ipixel = 0
                myYpixel = yPixel
                myXpixel = Xo + (x1(ipixel) - MyG.Xmin) * scx
                gPDF.AddLine(iXpixel, iYpixel, myXpixel, myYpixel)

                gPDF.CloseFigure()

                ' The transparency level is held at 25 or above before the fill colour is built
                ' from the brush colour.
                Dim ShowTransparentLevelLOC As Integer = Math.Max(ShowTransparentLevel, 25)
                PixelREF.Color = ReturnColor(ShowTransparentModel, ShowTransparentLevelLOC, MyFillBrush.Color)


                g.FillPath(PixelREF, gPDF)
                g.DrawPath(MyPen, gPDF)

            Catch ex As Exception
            End Try




            ' Labels use MyFontSmall and are centred horizontally on their sample. The minimum
            ' text sits a third of its height below the vertex, and the maximum text sits its full
            ' height plus 5 pixels above it.
            If Show_MinMaxB Then
                Dim Mstr As String
                If valMIN < 0 And iMIN >= 0 Then
                    ipixel = iMIN
                    ' The value is rounded to iRound decimals and followed by a space and the unit
                    ' text. For example, -12.3456 with iRound 2 becomes -12.35 followed by MyUnit.
                    Mstr = Math.Round(valMIN, iRound) & " " & MyUnit
                    iYpixel = yPixel - valI(ipixel) * SCLDraw + Offset * scy + g.MeasureString(Mstr, MyFontSmall).Height / 3
                    iXpixel = Xo + (x1(ipixel) - MyG.Xmin) * scx - g.MeasureString(Mstr, MyFontSmall).Width / 2
                    g.DrawString(Mstr, MyFontSmall, System.Drawing.Brushes.Black, iXpixel, iYpixel)
                End If
                If valMAX > 0 And iMax >= 0 Then
                    ipixel = iMax
                    Mstr = Math.Round(valMAX, iRound) & " " & MyUnit
                    iYpixel = yPixel - valI(ipixel) * SCLDraw + Offset * scy - g.MeasureString(Mstr, MyFontSmall).Height - 5
                    iXpixel = Xo + (x1(ipixel) - MyG.Xmin) * scx - g.MeasureString(Mstr, MyFontSmall).Width / 2
                    g.DrawString(Mstr, MyFontSmall, System.Drawing.Brushes.Black, iXpixel, iYpixel)
                End If
            End If
            ' The font, brushes and path created in this method are released. MyPen and
            ' MyFillBrush come from the caller and are left open.
            MyFont.Dispose()
            PixelREF.Dispose()
            MyPen1.Dispose()
            gPDF.Dispose()
        End Sub

        ''' <summary>
        ''' Returns the strips whose IsPileStrip flag equals the argument, in their original order.
        ''' If none match, the list is empty.
        ''' </summary>
        Public Function ReturnListOfPileStripMatch(ByVal IsPileStripToMatch As Boolean) As List(Of SlabStrip)
            Dim MyList As List(Of SlabStrip) = New List(Of SlabStrip)
            For Each ST In SlabStrips
                If ST.IsPileStrip = IsPileStripToMatch Then MyList.Add(ST)
            Next
            Return MyList
        End Function

        ''' <summary>
        ''' Collects the distinct directions of the given strips, each computed by
        ''' FindAnglefromX(N1, N2). Rounding happens only when iR is greater than 0, so the default
        ''' -1 and 0 keep full precision. Rounding first lets nearly equal directions merge in
        ''' ListRemoveDuplicates.
        ''' </summary>
        Public Function ReturnListOfAngleDirectionsForSlabStrips(ByRef L As List(Of SlabStrip), Optional ByVal iR As Integer = -1) As List(Of Double)
            Dim MyList As List(Of Double) = New List(Of Double)
            For Each ST In L
                Dim ANGLE As Double = FindAnglefromX(ST.N1, ST.N2)
                If iR > 0 Then ANGLE = Math.Round(ANGLE, iR)
                MyList.Add(ANGLE)
            Next
            If MyList.Count > 1 Then ListRemoveDuplicates(MyList)
            Return MyList
        End Function

        ''' <summary>
        ''' Makes this footing and F2 share one envelope per sub-strip. Afterwards both hold the
        ''' larger MmaxUglobal, the smaller MminUglobal and the larger VmaxUglobal; for example,
        ''' MmaxUglobal 12 here and 15 in F2 leaves 15 in both. Strips and sub-strips are paired by
        ''' index, and only indices present in both footings are touched.
        ''' </summary>
        Public Sub PassMatchSlabStripGlobalMax(ByRef F2 As Footing)
            Dim n1 As Integer = SlabStrips.Count - 1
            Dim n2 As Integer = F2.SlabStrips.Count - 1
            ' Returns at once when either footing has no strips.
            If n1 < 0 Or n2 < 0 Then Exit Sub
            For iST = 0 To Math.Min(n1, n2)
                For ist2 = 0 To Math.Min(SlabStrips(iST).Strips.Count - 1, F2.SlabStrips(iST).Strips.Count - 1)
                    SlabStrips(iST).Strips(ist2).MmaxUglobal = Math.Max(SlabStrips(iST).Strips(ist2).MmaxUglobal, F2.SlabStrips(iST).Strips(ist2).MmaxUglobal)
                    F2.SlabStrips(iST).Strips(ist2).MmaxUglobal = SlabStrips(iST).Strips(ist2).MmaxUglobal
                    SlabStrips(iST).Strips(ist2).MminUglobal = Math.Min(SlabStrips(iST).Strips(ist2).MminUglobal, F2.SlabStrips(iST).Strips(ist2).MminUglobal)
                    F2.SlabStrips(iST).Strips(ist2).MminUglobal = SlabStrips(iST).Strips(ist2).MminUglobal
                    SlabStrips(iST).Strips(ist2).VmaxUglobal = Math.Max(SlabStrips(iST).Strips(ist2).VmaxUglobal, F2.SlabStrips(iST).Strips(ist2).VmaxUglobal)
                    F2.SlabStrips(iST).Strips(ist2).VmaxUglobal = SlabStrips(iST).Strips(ist2).VmaxUglobal
                Next
            Next

        End Sub

        ''' <summary>
        ''' Builds a table indexed as (column, row) with 14 columns. Row 0 holds the headers, row 1
        ''' the critical values, and each strip gets one row after that, hence n + 2 as the last row
        ''' index. With no strips n is -1, and the table holds only the header and critical rows.
        ''' Numbers are stored as strings through implicit conversion.
        ''' </summary>
        Public Function GenerateSlabStripSummaryTable(ByRef MyI As ProjectInformation) As String(,)
            Dim n As Integer = SlabStrips.Count - 1
            Dim MyDataTable(13, n + 2) As String
            MyDataTable(0, 0) = "Strip "
            MyDataTable(1, 0) = "x1 (" & MyI.UnitL & ")"
            MyDataTable(2, 0) = "y1 (" & MyI.UnitL & ")"
            MyDataTable(3, 0) = "x2 (" & MyI.UnitL & ")"
            MyDataTable(4, 0) = "y2 (" & MyI.UnitL & ")"
            MyDataTable(5, 0) = "MmaxU (" & MyI.UnitM & "/" & MyI.UnitL & ")"
            MyDataTable(6, 0) = "MminU (" & MyI.UnitM & "/" & MyI.UnitL & ")"
            MyDataTable(7, 0) = "VmaxU (" & MyI.UnitF & "/" & MyI.UnitL & ")"
            MyDataTable(8, 0) = "RAT.STR"
            MyDataTable(9, 0) = "RAT.STR.M"
            MyDataTable(10, 0) = "RAT.STR.V"
            MyDataTable(11, 0) = "Width (" & MyI.UnitL & ")"
            MyDataTable(12, 0) = "Ast.Top"
            MyDataTable(13, 0) = "Ast.Bot"

            Dim iRow As Integer = 0
            ' Each helper returns a strip index. A negative index leaves the matching cell of the
            ' critical row blank.
            Dim ix1 As Integer = SlabStripGenerator.ReturnSlabStripMaxMomentPerWidthIndex(SlabStrips, False)
            Dim ix2 As Integer = SlabStripGenerator.ReturnSlabStripMinMomentPerWidthIndex(SlabStrips, False)
            iRow += 1
            MyDataTable(0, iRow) = "Critical"
            MyDataTable(1, iRow) = "-"
            MyDataTable(2, iRow) = "-"
            MyDataTable(3, iRow) = "-"
            MyDataTable(4, iRow) = "-"
            If ix1 >= 0 Then
                MyDataTable(5, iRow) = Math.Round(SlabStrips(ix1).ReturnMaxMomentPerWidth, MyI.RoundM)
            Else
                MyDataTable(5, iRow) = " "
            End If
            If ix2 >= 0 Then
                MyDataTable(6, iRow) = Math.Round(SlabStrips(ix2).ReturnMinMomentPerWidth, MyI.RoundM)
            Else
                MyDataTable(6, iRow) = " "
            End If

            ' The ratio cells of the critical row come from the footing-wide RAT_MAX_STR values.
            ' Column 7, the shear column, is left unset in this row.
            MyDataTable(8, iRow) = Math.Round(RAT_MAX_STR, 3)
            MyDataTable(9, iRow) = Math.Round(RAT_MAX_STR_MOMENT, 3)
            MyDataTable(10, iRow) = Math.Round(RAT_MAX_STR_SHEAR, 3)
            MyDataTable(11, iRow) = " "
            MyDataTable(12, iRow) = " "
            MyDataTable(13, iRow) = " "

            For Each DR In SlabStrips
                iRow += 1
                ' iRow is 2 for the first strip, so strips are numbered from 1.
                MyDataTable(0, iRow) = "Strip " & iRow - 1
                MyDataTable(1, iRow) = Math.Round(DR.N1.X, 3)
                MyDataTable(2, iRow) = Math.Round(DR.N1.Y, 3)
                MyDataTable(3, iRow) = Math.Round(DR.N2.X, 3)
                MyDataTable(4, iRow) = Math.Round(DR.N2.Y, 3)
                MyDataTable(5, iRow) = Math.Round(DR.ReturnMaxMomentPerWidth, MyI.RoundM)
                MyDataTable(6, iRow) = Math.Round(DR.ReturnMinMomentPerWidth, MyI.RoundM)
                ' Shear gets one more decimal than the force rounding setting.
                MyDataTable(7, iRow) = Math.Round(DR.ReturnMaxShearPerWidth, MyI.RoundF + 1)
                ' The overall ratio is the larger of the moment and shear ratios; for example,
                ' 0.82 and 0.47 give 0.82.
                MyDataTable(8, iRow) = Math.Round(Math.Max(DR.RAT_STR_MCAP, DR.RAT_STR_VCAP), 3)
                MyDataTable(9, iRow) = Math.Round(DR.RAT_STR_MCAP, 3)
                MyDataTable(10, iRow) = Math.Round(DR.RAT_STR_VCAP, 3)
                MyDataTable(11, iRow) = Math.Round(DR.Width, 3)
                ' Reinforcement text comes from the first sub-strip only. A strip with no
                ' sub-strips shows "-".
                If DR.Strips.Count > 0 Then
                    MyDataTable(12, iRow) = DR.Strips(0).GetPlacedReinforcementDescribeTop
                    MyDataTable(13, iRow) = DR.Strips(0).GetPlacedReinforcementDescribeBottom
                Else
                    MyDataTable(12, iRow) = "-"
                    MyDataTable(13, iRow) = "-"
                End If
            Next

            Return MyDataTable

        End Function
        ''' <summary>
        ''' Copies the bottom, top and placed reinforcement of each sub-strip to the sub-strip at
        ''' the same indices in F2. F2 is expected to have at least as many strips and sub-strips.
        ''' Any exception ends the copy silently, and what was already copied is kept.
        ''' </summary>
        Public Sub CopySlabStripReinforcementsToFooting(ByRef F2 As Footing)
            Try
                For iST = 0 To SlabStrips.Count - 1
                    For ist2 = 0 To SlabStrips(iST).Strips.Count - 1
                        SlabStrips(iST).Strips(ist2).CloneBotReinforcementSetTo(F2.SlabStrips(iST).Strips(ist2))
                        SlabStrips(iST).Strips(ist2).CloneTopReinforcementSetTo(F2.SlabStrips(iST).Strips(ist2))
                        SlabStrips(iST).Strips(ist2).ClonePlacedReinforcementsTo(F2.SlabStrips(iST).Strips(ist2))
                    Next
                Next
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds SideWalls from the footing outline with one PerimeterWall per outline edge.
        ''' Each wall holds WallResults stations spaced along the edge, sized for nSTAGES and for
        ''' nJJ divisions over the wall height.
        ''' </summary>
        Public Sub GenerateSideWalls(ByRef nSTAGES As Integer)
            Dim xPath() As Double
            Dim yPath() As Double
            GeneratePathPTS(xPath, yPath, True, True)
            Dim n As Integer = xPath.GetUpperBound(0)
            ' Appends the first point when the path is not closed, so the loop below also covers
            ' the edge back to the start.
            If xPath(n) <> xPath(0) Or yPath(n) <> yPath(0) Then
                ReDim Preserve xPath(n + 1)
                ReDim Preserve yPath(n + 1)
                xPath(n + 1) = xPath(0)
                yPath(n + 1) = yPath(0)
            End If
            SideWalls.Clear()
            ' Target station spacing along an edge: 5 model length units, or 1.5 when UnitSystem
            ' is above 1.
            Dim dd As Double = 5
            If GeneralInfo.UnitSystem > 1 Then dd = 1.5
            Dim zBOTTOM As Double = GetSideWallElevationBOTTOM()
            Dim zTOP As Double = GetSideWallElevationTOP()
            ' Divisions over the height use a quarter of dd. With dd 5 and a 10-unit wall, 10 /
            ' 1.25 = 8 divisions, and the count never goes below 3.
            Dim nJJ As Integer = (zTOP - zBOTTOM) / (0.25 * dd)
            nJJ = Math.Max(nJJ, 3)

            For i = 0 To xPath.GetUpperBound(0) - 1
                ' Edge length divided by dd, rounded on assignment and held at 1 or more, so every
                ' edge gets both end stations. An 11-unit edge with dd 5 gives 2.2, so nJ = 2,
                ' with stations at 0, 5.5 and 11.
                Dim nJ As Integer = Math.Sqrt((xPath(i + 1) - xPath(i)) ^ 2 + (yPath(i + 1) - yPath(i)) ^ 2) / dd
                nJ = Math.Max(1, nJ)
                Dim x0, y0 As Double
                ' The station axis angle is the FindAnglefromX result for the edge, turned by
                ' minus a quarter turn.
                Dim ANGLE As Double = FindAnglefromX(xPath(i + 1), yPath(i + 1), xPath(i), yPath(i)) - Math.PI / 2
                Dim MyPerimeter As New PerimeterWall
                MyPerimeter.N1.X = xPath(i)
                MyPerimeter.N1.Y = yPath(i)
                MyPerimeter.N2.X = xPath(i + 1)
                MyPerimeter.N2.Y = yPath(i + 1)
                For J = 0 To nJ
                    x0 = xPath(i) + J / nJ * (xPath(i + 1) - xPath(i))
                    y0 = yPath(i) + J / nJ * (yPath(i + 1) - yPath(i))
                    Dim MyRES As WallResults = New WallResults
                    ' RES.S starts at 1. The tributary length goes into the WallResults object's
                    ' own S further below.
                    MyRES.RES.S = 1
                    MyRES.RES.x = x0
                    MyRES.RES.y = y0
                    MyRES.RES.Top = zTOP
                    MyRES.RES.L = zTOP - zBOTTOM
                    MyRES.RES.xAxisRAD = ANGLE
                    MyRES.RedimWallResults(nSTAGES, nJJ)
                    MyPerimeter.RES.Add(MyRES)
                Next J
                ' Tributary lengths are set here. An end station takes half the distance to its
                ' neighbour, and an inner station takes half the distance between its two
                ' neighbours, so the lengths add up to the edge length. For the 11-unit edge with
                ' three stations they are 2.75, 5.5 and 2.75. RES(1) always exists because nJ is
                ' at least 1.
                Dim S As Double = Math.Sqrt((xPath(i) - MyPerimeter.RES(1).RES.x) ^ 2 + (yPath(i) - MyPerimeter.RES(1).RES.y) ^ 2) / 2
                MyPerimeter.RES(0).S = S
                For J = 1 To nJ - 1
                    S = Math.Sqrt((MyPerimeter.RES(J + 1).RES.x - MyPerimeter.RES(J - 1).RES.x) ^ 2 + (MyPerimeter.RES(J + 1).RES.y - MyPerimeter.RES(J - 1).RES.y) ^ 2) / 2
                    MyPerimeter.RES(J).S = S
                Next
                S = Math.Sqrt((MyPerimeter.RES(nJ).RES.x - MyPerimeter.RES(nJ - 1).RES.x) ^ 2 + (MyPerimeter.RES(nJ).RES.y - MyPerimeter.RES(nJ - 1).RES.y) ^ 2) / 2
                MyPerimeter.RES(nJ).S = S
                SideWalls.Add(MyPerimeter)
            Next

        End Sub

    End Class

End Module
