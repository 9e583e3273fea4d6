' Renders one page of a borehole log onto a GDI+ surface from a template of columns and header
' boxes, and records a hit-test region for each drawn element so a later click can be traced back
' to its sample, unit, test, segment or note. Draw is the entry point: it sets a default depth
' increment, derives the page number and page count, then lets DrawColumns walk the template
' columns left to right, drawing each header and border and dispatching on the column type to the
' sample, geological unit, test, piezometer and graph drawers; header boxes, foot notes, the outer
' border and the side note follow. Every drawer appends to Items, which is cleared only when a
' draw asks for it, while ColumnPT and ColPaths must be filled by GenerateColumnPT for the same
' template before drawing. Depth maps to pixels linearly through SCLY, the template's column pixel
' height divided by DepthInc.
Imports System.Runtime.InteropServices
Imports System.Xml

Module MOD_BoreholeLog
    ''' <summary>
    ''' Draws one page of a boring's log and keeps the per-column geometry and the hit-test records
    ''' produced by the last draw.
    ''' </summary>
    Public Class BoreholeLogView
        Public template As Integer 'index of template used in the project
        ''' <summary>
        ''' Left edge of each template column relative to the page origin, in template column order;
        ''' DrawHeaderBox reads it through a box's C1 and C2 to size boxes that merge columns.
        ''' </summary>
        Public ColumnPT As New List(Of PointF)
        ''' <summary>
        ''' One DetectionPath per template column, same order as ColumnPT; DrawColumnBorders adds
        ''' the column's rectangle to the entry at the column's index.
        ''' </summary>
        Public ColPaths As New List(Of MOD_NewDrawingFunctions.DetectionPath)
        ''' <summary>
        ''' Hit-test records appended by every drawer during a page draw; Draw clears it only when
        ''' ResetDetectPaths is True, otherwise each draw appends to the existing list.
        ''' </summary>
        Public Items As New List(Of BoreholeViewItem)
        ''' <summary>
        ''' Shared by every instance; DrawSampleBox passes these three objects to all the sampler
        ''' shape drawers, so changing or disposing them affects every view.
        ''' </summary>
        Public Shared FillBrush As Brush = New SolidBrush(Color.LightGray)
        Public Shared PenIn As Pen = New Pen(Color.Black, 1)
        Public Shared PenOut As Pen = New Pen(Color.Black, 2)

        ''' <summary>
        ''' Starts at 100 and is only rescaled in the constructor, so later changes to the unit
        ''' system do not reach an existing instance.
        ''' </summary>
        Public DepthMax As Double = 100
        Public Sub New()
            ' For a unit system above 1 the default is multiplied by ft_m and rounded to one
            ' decimal; unit systems 0 and 1 keep 100.
            If MOD_3D_Project.GeneralInfo.UnitSystem > 1 Then
                DepthMax *= ft_m
                DepthMax = Math.Round(DepthMax, 1)
            End If
        End Sub

        ''' <summary>
        ''' Builds the running left edge of each column, starting at x 0 and adding each width;
        ''' widths 40, 60 and 80 give X values 0, 40 and 100, all with Y set to y1. Both lists are
        ''' cleared first, so rerun this whenever the template's columns change, because DrawColumns
        ''' indexes ColPaths by column position and fails on a list shorter than the column list.
        ''' </summary>
        Public Sub GenerateColumnPT(ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate, ByRef y1 As Integer)
            Dim cx As Integer
            Me.ColPaths.Clear()
            Me.ColumnPT.Clear()
            For Each c As MOD_BoreholeLogTemplate.BoreholeColumn In t.Columns
                ' cx starts at the Integer default of 0, so the first column always sits at the
                ' page origin.
                Me.ColumnPT.Add(New PointF With {.X = cx, .Y = y1})
                cx += c.Width
                Me.ColPaths.Add(New MOD_NewDrawingFunctions.DetectionPath)
            Next
        End Sub
        ''' <summary>
        ''' Pixels per depth unit: a column area from y 100 to y 700 with DepthInc 30 gives 600 / 30
        ''' = 20 pixels per unit. Every depth-to-pixel conversion in this class uses this value, and
        ''' Draw replaces a DepthInc of zero or less before any drawer calls it.
        ''' </summary>
        Public Function SCLY(ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate) As Double
            SCLY = (t.ColumnEndY - t.ColumnStartY) / t.DepthInc
        End Function

        Public Sub SetScale(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate)
        End Sub
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("BoreholeLogView")
            w.WriteEndElement()
        End Sub


        ''' <summary>
        ''' Draws one page for the depth window StartDepth to EndDepth with its top-left at xo, yo
        ''' and the column data area starting hStart pixels below yo. The optional SCLY and SCLX
        ''' parameters hide the SCLY function inside this method and only scale the foot notes;
        ''' column geometry is scaled by SCLY(t) inside DrawColumns.
        ''' </summary>
        Public Sub Draw(ByRef g As Graphics, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate, ByRef xo As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef b As MOD_BoringClass.Boring, ByRef BoringIndex As Integer, ByRef gb As MOD_GeoTestProject.GeoBaseProject, ByRef MyI As MODprojectInfo.ProjectInformation, ResetDetectPaths As Boolean, IsPrintView As Boolean, Optional ByVal SCLY As Double = 1.0, Optional ByVal SCLX As Double = 1.0, Optional ByVal RescaleText As Boolean = False)
            'CRITICAL LOOP FOR MAPPING THE LOCATION O FEACH DRAWING PART!!

            If ResetDetectPaths Then ' We just finished drawing so reset Detection Paths
                ' Starting a new draw here drops the previous hit regions, otherwise every drawer
                ' below appends duplicates of the same elements.
                Me.Items.Clear()
            End If
            ' A missing or negative increment is replaced by 30 for unit system 1 and by 10 for
            ' any other; the value is written into the template itself, so it persists after this
            ' call.
            If t.DepthInc <= 0.0 Then
                If MOD_3D_Project.GeneralInfo.UnitSystem = 1 Then
                    t.DepthInc = 30
                Else
                    t.DepthInc = 10
                End If
            End If

            ' StartDepth goes in converted to Integer and DepthInc is read as Integer, so
            ' fractional values are rounded before the page is worked out.
            Dim pageno As Integer = ReturnPageNumber(CInt(StartDepth), t.DepthInc)
            ' The page count comes from the boring's total depth, not from EndDepth, so it is the
            ' same for every page of a boring.
            Dim nPages As Integer = ReturnNumberOfPages(b, MyI, t)


            ' Columns are drawn before the header boxes on purpose: boxes that merge columns fill
            ' white over the column headers they cover, and that only hides the headers if they
            ' are already drawn.
            DrawColumns(g, t, xo, yo, hStart, StartDepth, EndDepth, t.DepthStep, b, BoringIndex, gb, pageno, ResetDetectPaths)

            Dim IsFirstPage As Boolean = True
            ' Page 1 is the only first page; header heights, header-box placement and graph axes
            ' switch to their second-page settings from page 2 on.
            If pageno > 1 Then IsFirstPage = False

            Me.DrawHeaderBoxes(g, xo, yo, t.Headers, t, IsFirstPage, Pens.Black, gb, b, pageno, nPages, IsPrintView)

            ' Foot notes, the thick outer border and the side note appear only in the print view,
            ' not on screen.
            If IsPrintView Then
                If b IsNot Nothing Then Me.DrawFootNotes(g, xo, yo, pageno, b.LogNotes, SCLX, SCLY, RescaleText)

                ' A new 4-pixel pen is built on every print draw for the outer frame.
                Dim MyPen As New Pen(Color.Black, 4)
                Me.DrawOutsideBorder(g, xo, yo, t, MyPen)

                ' A negative FileInfoType turns off the file name note beside the page.
                If t.FileInfoType >= 0 Then
                    Me.DrawSideNote(g, xo, yo, t)
                End If
            End If

        End Sub
        ''' <summary>
        ''' Draws a sheet for a single geotechnical test with header boxes only and no depth
        ''' columns. The page is fixed at 1 of 1, the test gt is handed to each header text, and
        ''' foot notes are scaled by the template's own ScaleX and ScaleY with text rescaling always
        ''' on.
        ''' </summary>
        Public Sub DrawWithoutColumnsGeotest(ByRef g As Graphics, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate, ByRef xo As Integer, ByRef yo As Integer, ByRef b As MOD_BoringClass.Boring, ByRef BoringIndex As Integer, ByRef gb As MOD_GeoTestProject.GeoBaseProject, ByRef MyI As MODprojectInfo.ProjectInformation, ResetDetectPaths As Boolean, IsPrintView As Boolean, ByRef gt As MOD_GeotechTest.GeotechTest)
            If ResetDetectPaths Then ' We just finished drawing so reset Detection Paths
                Me.Items.Clear()
            End If
            ' With the page fixed at 1, IsFirstPage stays True, so header boxes limited to later
            ' pages are never drawn on this sheet.
            Dim pageno As Integer = 1
            Dim nPages As Integer = 1


            Dim IsFirstPage As Boolean = True
            If pageno > 1 Then IsFirstPage = False

            Me.DrawHeaderBoxesGeotest(g, xo, yo, t.Headers, t, IsFirstPage, Pens.Black, gb, b, pageno, nPages, IsPrintView, gt)

            If IsPrintView Then
                If b IsNot Nothing Then Me.DrawFootNotes(g, xo, yo, pageno, b.LogNotes, t.ScaleX, t.ScaleY, True)

                Dim MyPen As New Pen(Color.Black, 4)
                Me.DrawOutsideBorder(g, xo, yo, t, MyPen)

                If t.FileInfoType >= 0 Then
                    Me.DrawSideNote(g, xo, yo, t)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Page count is the total depth divided by DepthInc, rounded up, with at least one page.
        ''' Depth 75 with DepthInc 30 gives Int(2.5) = 2, and 2 × 30 = 60 is below 75, so 3 pages;
        ''' depth 60 gives exactly 2; depth 0 gives 1.
        ''' </summary>
        Public Function ReturnNumberOfPages(ByRef b As MOD_BoringClass.Boring, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate) As Integer
            Dim depth As Double = b.ReturnTotalDepth(MyI)
            Dim np As Integer = Math.Max(Int(depth / t.DepthInc), 1.0)
            If (np * t.DepthInc) < depth Then np += 1
            ReturnNumberOfPages = np
        End Function
        ''' <summary>
        ''' Returns the 1-based page whose window starts at startDepth: depthInc 30 gives page 1 for
        ''' 10, page 2 for 30 or 45, and page 3 for 60. The Math.Max keeps any start below one
        ''' increment on page 1, and the comparison adds one once the start reaches the next
        ''' multiple.
        ''' </summary>
        Public Function ReturnPageNumber(ByRef startDepth As Integer, ByRef depthInc As Integer) As Integer
            Dim PageNo As Integer
            PageNo = Math.Max(Int((startDepth) / depthInc), 1.0)
            If startDepth >= PageNo * depthInc Then
                PageNo += 1
            End If
            ReturnPageNumber = PageNo
        End Function
        ''' <summary>
        ''' Frames the whole template area, whose size comes from the template and not from the
        ''' columns.
        ''' </summary>
        Public Sub DrawOutsideBorder(ByRef g As Graphics, ByRef xo As Integer, ByRef Yo As Integer, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate, ByRef MyPen As Pen)
            Dim r As New Rectangle
            r.X = xo
            r.Y = Yo
            r.Width = t.Width
            r.Height = t.Height
            g.DrawRectangle(MyPen, r)
        End Sub

        ''' <summary>
        ''' Draws the header cell of one column above yC, which is the top of the data area, so the
        ''' cell spans yC − HeadH to yC. The last column is widened to the page's right edge: page
        ''' width 800 at Xo 20 with the column starting at 650 gives a cell 170 pixels wide whatever
        ''' the column's own width.
        ''' </summary>
        Public Sub DrawColumnHeader(ByRef g As Graphics, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yC As Integer, ByRef MyFont As Font, ByRef IsFirstPage As Boolean, ByRef IsLastCol As Boolean, ByRef Xo As Integer, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate)
            'Draws the Column Header Area
            Dim HeadH As Integer = c.HeaderHeight
            Dim wi As Integer = c.Width
            If IsLastCol Then
                wi = (t.Width + Xo) - xC
            End If

            ' Pages after the first use the column's separate second-page header height, so
            ' shorter repeated headers leave more room for data.
            If IsFirstPage = False Then
                HeadH = c.HeaderHeight2ndPage
            End If
            ' Vertical headers put the units on the same line after a space and rotate the text
            ' 270 degrees; the x position subtracts half the measured line height so the rotated
            ' text is centred across the cell, and y starts 2 pixels above the data area.
            If c.HeaderIsVertical Then
                Dim Str As String = c.HeaderDescription
                If c.Units <> "" Then
                    Str &= " " & c.Units
                End If
                Dim Ht As Double = g.MeasureString(Str, MyFont).Height
                RotateString(g, Str, 270, xC + wi / 2 - Ht / 2, yC - 2, MyFont)
            Else
                ' Horizontal headers put the units on their own line and lay the text out in the
                ' cell inset 2 pixels at top and bottom, using the column's own horizontal and
                ' vertical alignment.
                Dim rec As New RectangleF
                rec.Width = wi
                rec.X = xC
                rec.Y = yC + 2 - HeadH
                rec.Height = HeadH - 4
                Dim DT As New StringFormat
                DT.Alignment = c.HorizontalAlignment
                DT.LineAlignment = c.VerticalAlignment
                Dim Str As String = c.HeaderDescription
                If c.Units <> "" Then
                    Str &= vbNewLine & c.Units
                End If
                g.DrawString(Str, MyFont, Brushes.Black, rec, DT)
            End If
            ' The cell frame is drawn in both orientations after the text, using the same widened
            ' width for the last column.
            Dim r As New Rectangle
            r.X = xC
            r.Width = wi
            r.Height = HeadH
            r.Y = yC - HeadH
            g.DrawRectangle(Pens.Black, r)
        End Sub

        ''' <summary>
        ''' Walks the template columns left to right with a position counter Cnt so each column
        ''' finds its DetectionPath in ColPaths. Every column gets a header and a border first, then
        ''' its content by type, then an optional water table mark. The data area starts at yo +
        ''' hStart for all columns.
        ''' </summary>
        Public Sub DrawColumns(ByRef g As Graphics, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate, ByRef xo As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef dstep As Double, ByRef b As MOD_BoringClass.Boring, ByRef BoringIndex As Integer, ByRef gb As MOD_GeoTestProject.GeoBaseProject, ByRef PageNo As Integer, ByRef ResetDetectPaths As Boolean)
            Dim yStartDraw As Integer = yo + hStart
            Dim xStartDraw As Integer = xo
            Dim DepthRange As Double = (EndDepth - StartDepth)
            Dim IsFirstPage As Boolean = True
            Dim Cnt As Integer = -1
            If PageNo > 1 Then IsFirstPage = False
            Dim IsLastColumn As Boolean = False
            Dim IndexLastColumn As Integer = t.Columns.Count - 1
            For Each c As MOD_BoreholeLogTemplate.BoreholeColumn In t.Columns
                Cnt += 1
                ' Only the column at the last index is flagged, so only it is stretched to the
                ' page edge; with no columns the loop body never runs.
                If Cnt = IndexLastColumn Then
                    IsLastColumn = True
                End If
                DrawColumnHeader(g, c, xStartDraw, yStartDraw, c.HeaderFont, IsFirstPage, IsLastColumn, xo, t)
                ' ColPaths(Cnt) must exist, which holds only if GenerateColumnPT was run with this
                ' same template.
                Me.DrawColumnBorders(g, c, xStartDraw, yStartDraw, StartDepth, EndDepth, SCLY(t), Me.ColPaths(Cnt), t, IsLastColumn, xo, ResetDetectPaths)
                ' Types 1, 5, 6 and 7 draw nothing beyond the header, border and optional water
                ' table mark.
                Select Case c.Type
                    Case 0 'Depth Column
                        ' DepthRange, the window height in depth units, is passed as the tick
                        ' method's depthInc, so ticks run from StartDepth up to EndDepth.
                        Me.DrawDepthColumn(g, c, xStartDraw, yStartDraw, StartDepth, DepthRange, dstep, SCLY(t), c.MyFont, t.DepthColAlignment)
                    Case 1 'Empty Column
                    Case 2 'Samples
                        ' The sample, unit, test, piezometer and graph drawers receive yo and
                        ' hStart separately and add them themselves, unlike the border and depth
                        ' column which get yStartDraw.
                        DrawSampleValues(g, b.Samples, c, xStartDraw, yo, hStart, StartDepth, EndDepth, t)
                    Case 3 'Geological Unit
                        DrawGeoDescriptions(g, b.GeoUnits, c, xStartDraw, yo, hStart, StartDepth, EndDepth, t, xo, IsLastColumn, b)
                    Case 4 'Tests Column
                        DrawTestValuesOnBoring(g, gb, c, xStartDraw, yo, hStart, StartDepth, EndDepth, b, BoringIndex, t)
                    Case 5 'Vs Piezometer
                    Case 6 'Sand Vert
                    Case 7 'Soil Strength Graph
                    Case 8 'Pizeometer
                        DrawPiezometerInstall(g, b.Piezometer, c, xStartDraw, yo, hStart, StartDepth, EndDepth, t, PageNo)
                    Case 9 'Graph
                        DrawGraphColumn(b, g, c, xStartDraw, yo, hStart, StartDepth, EndDepth, t, BoringIndex, gb, IsLastColumn, xo, dstep, PageNo)
                End Select

                'Draw watertable if necessary
                If c.ShowWaterTable = True Then
                    ' The water table drawer also receives yo and hStart separately and adds them,
                    ' as its yo and yStart parameters.
                    Me.DrawWaterMarkOnColumns(g, c, xStartDraw, yo, hStart, StartDepth, EndDepth, b, SCLY(t), c.MyFont, c.WaterTablePos)
                End If
                ' The next column starts at this column's template width, even for the widened
                ' last column, which keeps xStartDraw in step with ColumnPT.
                xStartDraw += c.Width
            Next

        End Sub
        ''' <summary>
        ''' Labels depth ticks at every dstep inside the window, excluding both ends: depthStart 30,
        ''' depthInc 30 and dstep 5 label 35, 40, 45, 50 and 55 at yStart + (depth − 30) × SCLY,
        ''' then 60 ends the loop. The start depth is skipped because the step is added before
        ''' drawing. dstep must be above zero, otherwise newTick never grows and the loop never
        ''' ends.
        ''' </summary>
        Public Sub DrawDepthColumn(ByRef g As Graphics, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xDraw As Integer, ByRef yStart As Integer, ByRef depthStart As Double, ByRef depthInc As Double, ByRef dstep As Double, ByRef SCLY As Double, ByRef myFont As Font, ByRef myDepthColAlignment As Integer)

            Dim newTick As Double
            Dim offs As Integer = 10
            Dim TickDepth As Double = depthStart + depthInc
            Dim yDraw As Integer
            Dim P As New Pen(Color.Black, 1)

            newTick = depthStart

            ' Alignment 0 puts a 10-pixel tick at the left edge and the label to its right; 1 puts
            ' 5-pixel ticks at both edges with the label centred between them; 2 puts a 10-pixel
            ' tick at the right edge with the label right-aligned before it. Any other value draws
            ' no ticks.
            Select Case myDepthColAlignment
                Case 0

                    Dim r As New RectangleF
                    r.Width = c.Width - offs - 1
                    r.X = xDraw + offs + 1
                    Do Until newTick > TickDepth
                        newTick += dstep
                        ' Leaving before drawing keeps the bottom boundary unlabelled, so with a
                        ' step that divides the window the boundary depth is labelled on neither
                        ' page.
                        If newTick >= TickDepth Then Exit Do
                        yDraw = yStart + (newTick - depthStart) * SCLY
                        g.DrawLine(P, xDraw, yDraw, xDraw + offs, yDraw)
                        ' Labels are rounded to whole numbers, so a step below 1 produces repeated
                        ' labels such as two ticks both shown as 30.
                        Dim Str As String = Math.Round(newTick, 0)
                        ' The label box is raised by half the text height so the number is centred
                        ' on its tick line.
                        r.Y = yDraw - g.MeasureString(Str, myFont).Height / 2
                        g.DrawString(Str, myFont, Brushes.Black, r)
                    Loop
                Case 1 'center
                    offs = 5
                    Dim DT As New StringFormat
                    DT.Alignment = StringAlignment.Center
                    Dim x1_0 As Integer = xDraw + offs
                    Dim x1_1 As Integer = xDraw + c.Width - offs
                    Dim x2_0 As Integer = xDraw + c.Width
                    Dim x2_1 As Integer = xDraw + offs + 1
                    Dim r As New RectangleF
                    ' The label box spans from just right of the left tick to just left of the
                    ' right tick: c.Width − 12 pixels starting at xDraw + 6.
                    r.Width = c.Width - offs * 2 - 2
                    r.X = x2_1
                    Do Until newTick > TickDepth
                        newTick += dstep
                        If newTick >= TickDepth Then Exit Do
                        yDraw = yStart + (newTick - depthStart) * SCLY
                        g.DrawLine(P, xDraw, yDraw, x1_0, yDraw)
                        g.DrawLine(P, x1_1, yDraw, x2_0, yDraw)
                        Dim Str As String = Math.Round(newTick, 0)
                        r.Y = yDraw - g.MeasureString(Str, myFont).Height / 2
                        g.DrawString(Str, myFont, Brushes.Black, r, DT)
                    Loop
                Case 2 'right aligned

                    offs = 10
                    Dim DT As New StringFormat
                    DT.Alignment = StringAlignment.Far
                    Dim x1_0 As Integer = xDraw + offs
                    Dim x1_1 As Integer = xDraw + c.Width - offs
                    Dim x2_0 As Integer = xDraw + c.Width
                    Dim x2_1 As Integer = xDraw + 1
                    Dim r As New RectangleF
                    ' The box starts 1 pixel right of the column edge and is c.Width − 12 wide, so
                    ' with far alignment the label ends just left of the right-hand tick.
                    r.Width = c.Width - offs - 2
                    r.X = x2_1
                    Do Until newTick > TickDepth
                        newTick += dstep
                        If newTick >= TickDepth Then Exit Do
                        yDraw = yStart + (newTick - depthStart) * SCLY
                        g.DrawLine(P, x1_1, yDraw, x2_0, yDraw)
                        Dim Str As String = Math.Round(newTick, 0)
                        r.Y = yDraw - g.MeasureString(Str, myFont).Height / 2
                        g.DrawString(Str, myFont, Brushes.Black, r, DT)
                    Loop
            End Select
        End Sub
        ''' <summary>
        ''' Draws up to two water table symbols in this column: the DepthStartWaterTable level with
        ''' a dashed pen and light gray fill, and the DepthWaterTable level with a solid pen and
        ''' light blue fill. Each is drawn only if its depth is set and lies in the window, both
        ''' ends included, so a level exactly on a page boundary appears on both pages.
        ''' </summary>
        Public Sub DrawWaterMarkOnColumns(ByRef g As Graphics, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xDraw As Integer, ByRef yo As Integer, ByRef yStart As Integer, ByRef depthStart As Double, ByRef endDepth As Double, ByRef b As MOD_BoringClass.Boring, ByRef SCLY As Double, ByRef myFont As Font, ByRef WaterPosition As Integer)
            'Draw watertable if necessary
            Dim offs As Integer = Math.Min(20, c.Width / 3)
            Dim yPos As Integer
            Dim xPos As Integer = xDraw
            ' Position 0 centres the symbol half a symbol in from the left edge, 1 at mid-column,
            ' 2 half a symbol in from the right edge; a 90-pixel column gives offs 20 and x
            ' offsets 10, 45 and 80. Any other value leaves x at the column edge.
            Select Case WaterPosition
                Case 0
                    xPos += offs / 2
                Case 1
                    xPos = xDraw + c.Width / 2
                Case 2
                    xPos = xDraw + c.Width - offs / 2
            End Select

            If b.DepthStartWaterTable IsNot Nothing Then
                If depthStart <= b.DepthStartWaterTable And b.DepthStartWaterTable <= endDepth Then
                    ' yStart here is the hStart passed by DrawColumns, so this is the usual linear
                    ' map from the data area top.
                    yPos = yo + yStart + (b.DepthStartWaterTable - depthStart) * SCLY
                    Dim pWater As New Pen(Color.Black, 1)
                    pWater.DashStyle = Drawing2D.DashStyle.Dash
                    Dim Wbrush As New SolidBrush(Color.LightGray)
                    DrawWaterMark(g, xPos, yPos, True, 100, pWater, Wbrush, offs)
                End If
            End If

            'draw regular watermark

            If b.DepthWaterTable IsNot Nothing Then
                If depthStart <= b.DepthWaterTable And b.DepthWaterTable <= endDepth Then
                    yPos = yo + yStart + (b.DepthWaterTable - depthStart) * SCLY
                    Dim pWater As New Pen(Color.Black, 1)
                    Dim Wbrush As New SolidBrush(Color.LightBlue)
                    DrawWaterMark(g, xPos, yPos, True, 100, pWater, Wbrush, offs)
                End If

            End If
        End Sub
        ''' <summary>
        ''' Frames one column from yStart down by the window height in pixels and records that
        ''' rectangle in the column's DetectionPath. The last column is widened to the page's right
        ''' edge the same way as its header.
        ''' </summary>
        Public Sub DrawColumnBorders(ByRef g As Graphics, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xDraw As Integer, ByRef yStart As Integer, ByRef depthStart As Double, ByRef depthEnd As Double, ByRef SCLY As Double, ByRef det As MOD_NewDrawingFunctions.DetectionPath, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate, ByRef isLast As Boolean, ByRef xo As Integer, ByRef ResetDetectPaths As Boolean)
            Dim r As New Rectangle
            Dim wi As Integer = c.Width
            If isLast Then
                wi = (xo + t.Width) - xDraw
            End If
            r.X = xDraw
            r.Y = yStart
            r.Width = wi
            ' Height is the window's depth span times the scale: 30 depth units at 20 pixels per
            ' unit gives 600 pixels.
            r.Height = SCLY * (depthEnd - depthStart)
            g.DrawRectangle(Pens.Black, r)
            ' With a reset, the path is replaced so it holds only this draw's rectangle; without
            ' one, the rectangle is added to the existing path, which then carries every earlier
            ' draw's rectangles too.
            If ResetDetectPaths Then
                det.GRP = New Drawing2D.GraphicsPath
            End If
            det.GRP.AddRectangle(r)
            ' The stored position is the column's top-left corner of the data area, not of its
            ' header.
            det.ActualX = xDraw
            det.ActualY = yStart

        End Sub


#Region "Samples"
        ''' <summary>
        ''' Passes every sample of the boring; the test against the depth window is done per sample
        ''' in DrawSampleValue.
        ''' </summary>
        Public Sub DrawSampleValues(ByRef g As Graphics, ByRef sl As List(Of MOD_BoreholeSample.BoreHoleSample), ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate)
            For Each s As MOD_BoreholeSample.BoreHoleSample In sl
                Me.DrawSampleValue(g, s, c, xC, yo, hStart, StartDepth, EndDepth, t)
            Next
        End Sub
        ''' <summary>
        ''' Draws one sample in a samples column according to the column's first sub-item code,
        ''' either as a sampler box or as text anchored at the sample's start depth. A sample
        ''' overlapping the window at all, ends included, is drawn, so for a sample that began above
        ''' the window the text y lies above the column top.
        ''' </summary>
        Public Sub DrawSampleValue(ByRef g As Graphics, ByRef s As MOD_BoreholeSample.BoreHoleSample, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate)

            Dim MyText As String
            If s.EndDepth < StartDepth Then Exit Sub
            If s.StartDepth > EndDepth Then Exit Sub
            Dim MyFont As Font = c.MyFont
            Select Case c.SubItemType(0)
                Case 0 'Depth To vertical
                    ' Code 0 shows the sampler's short description from its type, with the sample
                    ' name on a line above it when a name is set.
                    MyText = MOD_BoreholeSample.BoreHoleSample.ReturnSamplerQuickDescribe(s.Type)
                    If s.Name <> "" Then
                        MyText = s.Name & vbNewLine & MyText
                    End If

                Case 1 'Sample Box
                    ' The box drawer adds its own hit region, so this returns before the text code
                    ' below.
                    DrawSampleBox(g, s, c, xC, yo, hStart, StartDepth, EndDepth, t)
                    Exit Sub
                Case 2 'Sample Name centered
                    ' The font size scales with depth: NomDiam × SCLY rounded to two decimals,
                    ' times 0.75. At 20 pixels per unit, 0.5 × 20 = 10 gives 7.5; with unit system
                    ' above 1, 0.15 × 20 = 3 gives 2.25. A scale so small that the size rounds to
                    ' 0 makes the Font constructor throw.
                    MyText = s.ReturnN1N2N3
                    Dim NomDiam As Double = 0.5
                    If MOD_3D_Project.GeneralInfo.UnitSystem > 1 Then NomDiam = 0.15
                    Dim lTXT As Single = Math.Round(NomDiam * Me.SCLY(t), 2) * 0.75

                    MyFont = New Font(MyFont.FontFamily, lTXT)

                Case 3
                    ' Codes 3 to 6 and 10 treat −1 as no value and draw nothing; codes 9 and 8
                    ' skip any negative value.
                    If s.NSPT = -1 Then Exit Sub
                    MyText = CStr(s.NSPT)


                Case 4
                    If s.N1 = -1 Then Exit Sub
                    MyText = CStr(s.N1)

                Case 5
                    If s.N2 = -1 Then Exit Sub
                    MyText = CStr(s.N2)

                Case 6
                    If s.N3 = -1 Then Exit Sub
                    MyText = CStr(s.N3)

                Case 10 'FI
                    If s.FI = -1 Then Exit Sub
                    MyText = CStr(s.FI)

                Case 9
                    If s.RQD < 0 Then Exit Sub
                    MyText = CStr(s.RQD)

                Case 8
                    If s.SCR < 0 Then Exit Sub
                    MyText = CStr(s.SCR)

                Case 7
                    ' Code 7 has no missing-value test, so whatever TCR holds is printed.
                    MyText = CStr(s.TCR)


            End Select

            ' Unknown codes leave MyText as Nothing, which compares equal to an empty string in
            ' Visual Basic, so nothing is drawn for them.
            If MyText <> "" Then
                Dim yText As Double = yo + hStart + (s.StartDepth - StartDepth) * SCLY(t)
                Dim r As New RectangleF
                r.X = xC + 2
                r.Width = c.Width - 4
                r.Y = yText
                ' Height is the measured height of the text without a width limit, so explicit
                ' line breaks count but word wrapping in the narrower box does not.
                r.Height = g.MeasureString(MyText, MyFont).Height
                g.DrawString(MyText, MyFont, Brushes.Black, r)
                ' The hit region is the text box, so the sample is found by clicking its text.
                AddViewItemFromRect(c, r, s)
            End If
            ' Only a font created for code 2 is disposed; the column's own font is shared and must
            ' stay alive.
            If MyFont IsNot c.MyFont Then MyFont.Dispose()
        End Sub
        ''' <summary>
        ''' Same linear map as the inline calculations: yo 50, hStart 120, depth 42, StartDepth 30
        ''' and 20 pixels per unit give 50 + 120 + 12 × 20 = 410, converted to Integer with
        ''' rounding.
        ''' </summary>
        Private Function GetYpixelFromDepth(ByRef yo As Integer, ByRef hStart As Integer, ByRef depthval As Double, ByRef StartDepth As Double, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate) As Integer
            GetYpixelFromDepth = yo + hStart + (depthval - StartDepth) * SCLY(t)
        End Function
        ''' <summary>
        ''' Records a hit region for a float rectangle by rounding each component to an Integer
        ''' rectangle. The item copies the column's type and every sub-item code, and Value is the
        ''' drawn object, so a click handler can tell what the region belongs to.
        ''' </summary>
        Private Sub AddViewItemFromRect(ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef rectF As RectangleF, ByRef s As Object)
            Dim item As New BoreholeViewItem
            item.ItemType = c.Type
            item.SubItem.AddRange(c.SubItemType)
            item.MyDetectPath.GRP = New Drawing2D.GraphicsPath
            item.MyDetectPath.GRP.AddRectangle(New Rectangle With {.X = CInt(rectF.X), .Y = CInt(rectF.Y), .Width = CInt(rectF.Width), .Height = CInt(rectF.Height)})
            item.Value = s
            Me.Items.Add(item)
        End Sub
        ''' <summary>
        ''' Integer-rectangle twin of the overload above; the same type, sub-items and Value are
        ''' stored.
        ''' </summary>
        Private Sub AddViewItemFromRect(ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef rect As Rectangle, ByRef s As Object)
            Dim item As New BoreholeViewItem
            item.ItemType = c.Type
            item.SubItem.AddRange(c.SubItemType)
            item.MyDetectPath.GRP = New Drawing2D.GraphicsPath
            item.MyDetectPath.GRP.AddRectangle(rect)
            item.Value = s
            Me.Items.Add(item)
        End Sub
#Region "sample Boxes"
        ''' <summary>
        ''' Draws a sampler symbol over the sample's depth interval. The filled shape stops
        ''' EndDistanceNoData above the sample end while the 2-pixel outline covers the whole
        ''' interval: a sample from 10 to 11.5 with 0.5 of no data at 20 pixels per unit fills 20
        ''' pixels inside a 30-pixel frame. Sampler types without a case get only the frame.
        ''' </summary>
        Public Sub DrawSampleBox(ByRef g As Graphics, ByRef s As MOD_BoreholeSample.BoreHoleSample, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate)
            Dim Y1 As Double = yo + hStart + (s.StartDepth - StartDepth) * SCLY(t)
            Dim Y2 As Double = yo + hStart + (s.EndDepth - StartDepth) * SCLY(t)
            Dim Y2no As Double = Y2

            If s.EndDistanceNoData > 0 Then
                ' Only a positive distance shortens the fill; zero or negative keeps it at the
                ' full interval.
                Y2no = yo + hStart + (s.EndDepth - s.EndDistanceNoData - StartDepth) * SCLY(t)
            End If

            Dim H As Double = Y2no - Y1


            Select Case s.Type
                Case BoreHoleSample.SamplerType.SPT
                    Me.DrawSampleBoxSPT(g, xC, Y1, H, c.Width, FillBrush, PenOut, PenIn)
                Case BoreHoleSample.SamplerType.SpragueHenwood
                    Me.DrawSampleSpragueHenwood(g, xC, Y1, H, c.Width, FillBrush, PenOut, PenIn)
                Case BoreHoleSample.SamplerType.ThinWall, BoreHoleSample.SamplerType.Piston, BoreHoleSample.SamplerType.Vacuum 'ThinWall
                    Me.DrawSampleBoxThinWall(g, xC, Y1, H, c.Width, FillBrush, PenOut, PenIn)
                Case BoreHoleSample.SamplerType.CoreSample, BoreHoleSample.SamplerType.ButtonSample, BoreHoleSample.SamplerType.BlockSample
                    Me.DrawSampleBoxCoreSample(g, xC, Y1, H, c.Width, FillBrush, PenOut, PenIn)
                Case BoreHoleSample.SamplerType.HandAuger
                    Me.DrawSampleBoxHandAuger(g, xC, Y1, H, c.Width, FillBrush, PenOut, PenIn)
                Case BoreHoleSample.SamplerType.DriveBarrel
                    Me.DrawSampleBoxDriveBarrel(g, xC, Y1, H, c.Width, FillBrush, PenOut, PenIn)
            End Select
            ' The outline and the hit region use the full interval Y1 to Y2, so the unfilled part
            ' is still clickable.
            Dim r As New Rectangle
            r.X = xC
            r.Width = c.Width
            r.Y = Y1
            r.Height = Y2 - Y1
            Dim MyPen As New Pen(Color.Black, 2)
            g.DrawRectangle(MyPen, r)
            'Add Item for DetectionPath
            Me.AddViewItemFromRect(c, r, s)
        End Sub

        ''' <summary>
        ''' Fills the lower-right triangle of the box: top-right, bottom-right and bottom-left
        ''' corners, closed back to the top-right.
        ''' </summary>
        Public Sub DrawSampleBoxSPT(ByRef g As Graphics, ByRef x1 As Integer, ByRef y1 As Integer, ByRef H As Integer, ByRef W As Integer, ByRef MyB As Brush, ByRef PenOut As Pen, ByRef PenIn As Pen)
            Dim grp As New Drawing2D.GraphicsPath
            Dim pts(2) As Point
            pts(0).X = (x1 + W)
            pts(0).Y = y1
            pts(1).X = pts(0).X
            pts(1).Y = (y1 + H)
            pts(2).X = x1
            pts(2).Y = pts(1).Y
            grp.AddLines(pts)
            grp.CloseFigure()
            g.FillPath(MyB, grp)
            g.DrawPath(PenIn, grp)
        End Sub
        ''' <summary>
        ''' Fills the whole box and outlines it with the inner pen.
        ''' </summary>
        Public Sub DrawSampleSpragueHenwood(ByRef g As Graphics, ByRef x1 As Integer, ByRef y1 As Integer, ByRef H As Integer, ByRef W As Integer, ByRef MyB As Brush, ByRef PenOut As Pen, ByRef PenIn As Pen)
            Dim grp As New Drawing2D.GraphicsPath
            Dim pts(3) As Point
            pts(0).X = x1
            pts(0).Y = y1
            pts(1).X = pts(0).X + W
            pts(1).Y = y1
            pts(2).X = pts(1).X
            pts(2).Y = pts(1).Y + H
            pts(3).X = x1
            pts(3).Y = pts(2).Y
            grp.AddLines(pts)
            grp.CloseFigure()
            g.FillPath(MyB, grp)
            g.DrawPath(PenIn, grp)
        End Sub
        ''' <summary>
        ''' Fills and outlines the right half of the box, then draws its bottom edge again.
        ''' </summary>
        Public Sub DrawSampleBoxThinWall(ByRef g As Graphics, ByRef x1 As Integer, ByRef y1 As Integer, ByRef H As Integer, ByRef W As Integer, ByRef MyB As Brush, ByRef PenOut As Pen, ByRef PenIn As Pen)
            Dim grp As New Drawing2D.GraphicsPath
            Dim pts(3) As Point
            pts(0).X = x1 + W / 2
            pts(0).Y = y1
            pts(1).X = x1 + W
            pts(1).Y = y1
            pts(2).X = pts(1).X
            pts(2).Y = pts(1).Y + H
            pts(3).X = x1 + W / 2
            pts(3).Y = pts(2).Y
            grp.AddLines(pts)
            grp.CloseFigure()
            g.FillPath(MyB, grp)
            g.DrawPath(PenIn, grp)
            g.DrawLine(PenIn, pts(2), pts(3))
        End Sub
        ''' <summary>
        ''' Same right-half outline as the thin-wall shape but without any fill.
        ''' </summary>
        Public Sub DrawSampleBoxCoreSample(ByRef g As Graphics, ByRef x1 As Integer, ByRef y1 As Integer, ByRef H As Integer, ByRef W As Integer, ByRef MyB As Brush, ByRef PenOut As Pen, ByRef PenIn As Pen)
            Dim grp As New Drawing2D.GraphicsPath
            Dim pts(3) As Point
            pts(0).X = x1 + W / 2
            pts(0).Y = y1
            pts(1).X = x1 + W
            pts(1).Y = y1
            pts(2).X = pts(1).X
            pts(2).Y = pts(1).Y + H
            pts(3).X = x1 + W / 2
            pts(3).Y = pts(2).Y
            grp.AddLines(pts)
            grp.CloseFigure()
            g.DrawPath(PenIn, grp)
            g.DrawLine(PenIn, pts(2), pts(3))
        End Sub
        ''' <summary>
        ''' Outlines the box and adds a diagonal from top-left to bottom-right; the fill brush is
        ''' not applied.
        ''' </summary>
        Public Sub DrawSampleBoxHandAuger(ByRef g As Graphics, ByRef x1 As Integer, ByRef y1 As Integer, ByRef H As Integer, ByRef W As Integer, ByRef MyB As Brush, ByRef PenOut As Pen, ByRef PenIn As Pen)
            Dim grp As New Drawing2D.GraphicsPath
            Dim pts(3) As Point
            pts(0).X = x1
            pts(0).Y = y1
            pts(1).X = pts(0).X + W
            pts(1).Y = y1
            pts(2).X = x1 + W
            pts(2).Y = pts(1).Y + H
            pts(3).X = x1
            pts(3).Y = pts(2).Y
            grp.AddLines(pts)
            grp.CloseAllFigures()
            g.DrawPath(PenIn, grp)
            g.DrawLine(PenIn, pts(0), pts(2))
        End Sub
        ''' <summary>
        ''' Outlines the box and adds two vertical lines at one and two thirds of the width; the
        ''' point array is reused with only X changed, so its top and bottom Y values still hold.
        ''' </summary>
        Public Sub DrawSampleBoxDriveBarrel(ByRef g As Graphics, ByRef x1 As Integer, ByRef y1 As Integer, ByRef H As Integer, ByRef W As Integer, ByRef MyB As Brush, ByRef PenOut As Pen, ByRef PenIn As Pen)
            Dim grp As New Drawing2D.GraphicsPath
            Dim pts(3) As Point
            pts(0).X = x1
            pts(0).Y = y1
            pts(1).X = pts(0).X + W
            pts(1).Y = y1
            pts(2).X = pts(1).X
            pts(2).Y = pts(1).Y + H
            pts(3).X = x1
            pts(3).Y = pts(2).Y
            grp.AddLines(pts)
            grp.CloseFigure()
            g.DrawPath(PenIn, grp)
            pts(0).X = (x1 + W / 3)
            pts(1).X = (x1 + 2 * W / 3)
            pts(3).X = pts(0).X
            pts(2).X = pts(1).X
            g.DrawLine(PenIn, pts(0), pts(3))
            g.DrawLine(PenIn, pts(1), pts(2))
        End Sub
#End Region
#End Region

#Region "Geological Unit Drawers"
        ''' <summary>
        ''' Chooses the unit drawer from the column's first sub-item code; any code other than 12,
        ''' 11 and 24 draws nothing in the column.
        ''' </summary>
        Public Sub DrawGeoDescriptions(ByRef g As Graphics, ByRef s As List(Of MOD_GeologicalUnit.GeologicalUnit), ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate, ByRef xo As Integer, ByRef IsLastCol As Boolean, ByRef b As MOD_BoringClass.Boring)
            Select Case c.SubItemType(0)
                Case 12 'Description
                    Me.DrawGeoUnitDescriptions(g, s, c, xC, yo, hStart, StartDepth, EndDepth, t)
                Case 11 'Lithology
                    Me.DrawGeoUnitLithology(g, s, c, xC, yo, hStart, StartDepth, EndDepth, t)
                Case 24 'geological Unit Graphical representation
                    Me.DrawMaterialGraphic(g, s, c, xC, xo, yo, hStart, StartDepth, EndDepth, t, IsLastCol, b)
            End Select

        End Sub
        ''' <summary>
        ''' Writes unit headers and descriptions down the column as a text flow: yStartDraw is a
        ''' cursor that each piece of text advances by its height. At each unit boundary strictly
        ''' inside the window a leader line crosses the column, and if earlier text runs past the
        ''' boundary the leader's middle is pushed down below that text and the cursor follows it.
        ''' Units starting at or after EndDepth are skipped.
        ''' </summary>
        Public Sub DrawGeoUnitDescriptions(ByRef g As Graphics, ByRef s As List(Of MOD_GeologicalUnit.GeologicalUnit), ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate)
            Dim YdrawEOL As Integer 'stores Last yStart of GrouART
            Dim yStart As Integer
            Dim idS As List(Of Integer) = New List(Of Integer)
            ' The order of this index list decides which unit is treated as the next one below,
            ' both for leaders and for the continued-header height limit.
            idS = MOD_GeologicalUnit.GeologicalUnit.ReturnSortedItemIndexes(s)
            Dim LastIndex As Integer = idS.Count - 1

            ' Leader x positions: the column edges, 5 pixels in from each edge and 15 pixels in
            ' from each edge; points 2 and 3 are the ones lowered when text is in the way, which
            ' gives the leader its jog.
            Dim pts(5) As Point
            Dim exdraw As Integer = 5
            Dim exHdraw As Integer = 15
            pts(0).X = xC
            pts(1).X = xC + exdraw
            pts(2).X = xC + exHdraw
            pts(3).X = xC + c.Width - exHdraw
            pts(4).X = xC + c.Width - exdraw
            pts(5).X = xC + c.Width


            Dim yStartDraw As Integer

            Dim szLeaderY As Integer = 10
            Dim leadOffs As Integer = 2
            ' The cursor starts 2 pixels below the column top; yEndLeaYer stays 10 pixels below
            ' the cursor and marks the lowest point a leader has to pass to clear the text above
            ' it.
            yStartDraw = yo + hStart + leadOffs
            Dim yEndLeaYer As Integer = yStartDraw + szLeaderY
            Dim xstr As Integer = xC + exHdraw
            Dim wStr As Integer = c.Width - exHdraw * 2
            Dim i As Integer
            Dim u As MOD_GeologicalUnit.GeologicalUnit
            Dim FakeBool As Boolean
            For i = 0 To LastIndex
                u = s(idS(i))
                If u.StartDepth >= EndDepth Then Continue For
                ' Both branches use the same strict test, so a unit starting exactly at StartDepth
                ' gets no leader on this page.
                If i < LastIndex Then
                    If u.StartDepth > StartDepth And u.StartDepth < EndDepth Then
                        yStart = Me.GetYpixelFromDepth(yo, hStart, u.StartDepth, StartDepth, t)
                        FakeBool = True
                    End If
                Else
                    If u.StartDepth > StartDepth And u.StartDepth < EndDepth Then
                        yStart = Me.GetYpixelFromDepth(yo, hStart, u.StartDepth, StartDepth, t)
                        FakeBool = True
                    End If
                End If

                If FakeBool = True Then
                    FakeBool = False
                    'DrawLeaders
                    SetPtPointY(pts, yStart)
                    ' Example: boundary at y 300, previous text ending at 305 so yEndLeaYer is
                    ' 315; the middle of the leader drops to 315 and the cursor moves to 317.
                    If yEndLeaYer > yStart Then
                        pts(2).Y = yEndLeaYer
                        pts(3).Y = yEndLeaYer
                        yStartDraw = yEndLeaYer + leadOffs
                    End If
                    g.DrawLines(Pens.Black, pts)
                    'check space availability for GrouART drawing
                    If yStartDraw < yStart Then yStartDraw = yStart + leadOffs
                End If


                'Draw Title
                If i < LastIndex Then
                    ' A unit that began above the page but whose next unit starts inside it gets
                    ' its header repeated at the top, limited to the pixels until that next
                    ' boundary plus 10; next unit 4 units down at 20 pixels per unit gives 90
                    ' pixels. The header is skipped if even one measured line is taller than that.
                    Dim uNext As MOD_GeologicalUnit.GeologicalUnit = s(idS(i + 1))
                    If u.StartDepth < StartDepth And uNext.StartDepth > StartDepth Then
                        Dim Hmax As Integer = (uNext.StartDepth - StartDepth) * SCLY(t) + szLeaderY
                        Dim HtitN As SizeF = g.MeasureString(u.Header, c.HeaderFont)
                        If HtitN.Height <= Hmax Then
                            'enough space
                            yStartDraw = DrawTextRect(g, u.Header, xstr, wStr, yStartDraw, c.HeaderFont, Brushes.Black, c, u, Hmax)
                            yEndLeaYer = yStartDraw + szLeaderY
                        End If
                    Else
                        ' Otherwise the header is drawn only for a unit starting inside the
                        ' window, start included, so a unit lying wholly above the page gets no
                        ' header.
                        If u.StartDepth >= StartDepth And u.StartDepth < EndDepth Then
                            yStartDraw = DrawTextRect(g, u.Header, xstr, wStr, yStartDraw, c.HeaderFont, Brushes.Black, c, u)
                            yEndLeaYer = yStartDraw + szLeaderY
                        End If
                    End If

                Else 'Last item LAST item
                    ' The last unit's header is drawn in both branches, for any last unit starting
                    ' before EndDepth.
                    If u.StartDepth < StartDepth Then
                        yStartDraw = DrawTextRect(g, u.Header, xstr, wStr, yStartDraw, c.HeaderFont, Brushes.Black, c, u)
                        yEndLeaYer = yStartDraw + szLeaderY
                    Else
                        yStartDraw = DrawTextRect(g, u.Header, xstr, wStr, yStartDraw, c.HeaderFont, Brushes.Black, c, u)
                        yEndLeaYer = yStartDraw + szLeaderY
                    End If
                End If

                'Draw Description
                If u.Description <> "" Then
                    ' A non-empty description is drawn for every unit not skipped by the EndDepth
                    ' test, with the column's body font, and it moves the cursor like a header
                    ' does.
                    yStartDraw = DrawTextRect(g, u.Description, xstr, wStr, yStartDraw, c.MyFont, Brushes.Black, c, u)
                    yEndLeaYer = yStartDraw + szLeaderY
                End If

            Next
        End Sub
        ''' <summary>
        ''' Draws a full-width line at each unit start inside the window, start included, and the
        ''' unit's lithology text 2 pixels below it. Unlike the description drawer there is no
        ''' running cursor, so text from boundaries that are close together can overlap.
        ''' </summary>
        Public Sub DrawGeoUnitLithology(ByRef g As Graphics, ByRef s As List(Of MOD_GeologicalUnit.GeologicalUnit), ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate)
            Dim YdrawEOL As Integer 'stores Last yStart of GrouART
            Dim yStart As Integer
            Dim idS As List(Of Integer) = New List(Of Integer)
            idS = MOD_GeologicalUnit.GeologicalUnit.ReturnSortedItemIndexes(s)
            Dim LastIndex As Integer = idS.Count - 1
            Dim pts(1) As Point
            pts(0).X = xC
            pts(1).X = xC + c.Width
            Dim yStartDraw As Integer
            Dim szLeaderY As Integer = 10
            Dim leadOffs As Integer = 2
            yStartDraw = yo + hStart + leadOffs
            Dim yEndLeaYer As Integer = yStartDraw + szLeaderY
            Dim xstr As Integer = xC + 2
            Dim wStr As Integer = c.Width - 4
            Dim i As Integer
            Dim u As MOD_GeologicalUnit.GeologicalUnit
            Dim FakeBool As Boolean
            For i = 0 To LastIndex
                u = s(idS(i))
                If u.StartDepth >= EndDepth Then Continue For
                If i < LastIndex Then
                    If u.StartDepth >= StartDepth And u.StartDepth < EndDepth Then
                        yStart = Me.GetYpixelFromDepth(yo, hStart, u.StartDepth, StartDepth, t)
                        FakeBool = True
                    End If
                Else
                    If u.StartDepth >= StartDepth And u.StartDepth < EndDepth Then
                        yStart = Me.GetYpixelFromDepth(yo, hStart, u.StartDepth, StartDepth, t)
                        FakeBool = True
                    End If
                End If

                If FakeBool = True Then
                    FakeBool = False
                    'DrawLeaders
                    SetPtPointY(pts, yStart)
                    g.DrawLines(Pens.Black, pts)
                    yEndLeaYer = yStart + leadOffs
                    ' The returned bottom y is discarded because each lithology label is placed
                    ' from its own boundary.
                    Call DrawTextRect(g, u.Lithology, xstr, wStr, yEndLeaYer, c.MyFont, Brushes.Black, c, u)
                End If

            Next
        End Sub

        ''' <summary>
        ''' Draws text in a box of the given width starting at y and returns the bottom y for the
        ''' next piece of text. The line count is the unwrapped text width divided by the box width,
        ''' rounded up: 250 pixels of text in a 100-pixel box gives 3 lines, and with 14-pixel lines
        ''' a height of 42, unless the unwrapped measured height is taller. Nothing returns y
        ''' unchanged and adds no hit region.
        ''' </summary>
        Public Function DrawTextRect(ByRef g As Graphics, ByRef val As String, ByRef x As Integer, ByRef width As Integer, ByRef y As Integer, ByRef MyFont As Font, ByRef MyBrush As Brush, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef s As Object) As Integer
            'we draw this for GeoUnits, with respect to SubSuurface Coordinates
            Dim r As New RectangleF
            r.X = x
            r.Y = y
            r.Width = width
            If val Is Nothing Then
                Return r.Y
            Else
                Dim Ln As Integer = val.Length
                ' The width is measured without a layout width, so wrapping at word breaks can
                ' need more lines than this estimate.
                Dim ActualValWidth As Integer = g.MeasureString(val, MyFont).Width
                Dim fHeight As Integer = g.MeasureString("A", MyFont).Height
                Dim actualHeight As Integer = g.MeasureString(val, MyFont).Height
                Dim testDivision As Double = ActualValWidth / width
                Dim nLines As Integer = Int(ActualValWidth / width)
                If testDivision <> nLines Then
                    nLines = nLines + 1
                End If
                r.Height = Math.Max(nLines * fHeight, actualHeight)

                g.DrawString(val, MyFont, MyBrush, r)
                ' Each drawn block becomes a hit region pointing at s, which for geological text
                ' is the unit.
                AddViewItemFromRect(c, r, s)
                Return r.Y + r.Height
            End If
        End Function
        ''' <summary>
        ''' Same layout but the height is capped at LimitHeight and the measured unwrapped height is
        ''' not used as a floor, so text beyond the cap is cut off and the returned bottom never
        ''' exceeds y + LimitHeight.
        ''' </summary>
        Public Function DrawTextRect(ByRef g As Graphics, ByRef val As String, ByRef x As Integer, ByRef width As Integer, ByRef y As Integer, ByRef MyFont As Font, ByRef MyBrush As Brush, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef s As Object, ByRef LimitHeight As Integer) As Integer
            'we draw this for GeoUnits, with respect to SubSuurface Coordinates
            Dim r As New RectangleF
            r.X = x
            r.Y = y
            r.Width = width
            If val Is Nothing Then
                Return r.Y
            Else
                Dim Ln As Integer = val.Length
                Dim ActualValWidth As Integer = g.MeasureString(val, MyFont).Width
                Dim fHeight As Integer = g.MeasureString("A", MyFont).Height
                Dim testDivision As Double = ActualValWidth / width
                Dim nLines As Integer = Int(ActualValWidth / width) 'calculated value based on font, for all its length
                If testDivision <> nLines Then
                    nLines = nLines + 1
                End If
                r.Height = Math.Min(nLines * fHeight, LimitHeight)

                g.DrawString(val, MyFont, MyBrush, r)
                AddViewItemFromRect(c, r, s)
                Return r.Y + r.Height
            End If
        End Function

        ''' <summary>
        ''' Sets every point's Y to the same value so a polyline becomes a straight horizontal line
        ''' before parts of it are bent.
        ''' </summary>
        Private Sub SetPtPointY(ByRef p() As Point, ByRef yVal As Integer)
            For i As Integer = 0 To p.GetUpperBound(0)
                p(i).Y = yVal
            Next
        End Sub


#End Region
#Region "Geological Unit Distinct Material Drawer"
        ''' <summary>
        ''' Fills the graphic column with one rectangle per unit in the index order from
        ''' ReturnSortedItemIndexes. Each unit gets the start depth of the unit after it as its
        ''' fallback bottom; for the last unit the fallback is the boring's TotalDepth when set and
        ''' positive, otherwise the page's EndDepth. A boring with no units draws nothing.
        ''' </summary>
        Public Sub DrawMaterialGraphic(ByRef g As Graphics, ByRef s As List(Of MOD_GeologicalUnit.GeologicalUnit), ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef Xo As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate, ByRef IsLastCol As Boolean, ByRef b As MOD_BoringClass.Boring)
            Dim idS As List(Of Integer) = New List(Of Integer)
            idS = MOD_GeologicalUnit.GeologicalUnit.ReturnSortedItemIndexes(s)
            If idS.Count = 0 Then Exit Sub
            Dim LastuNext As Double
            Dim LastIndex As Integer = idS.Count - 1
            For i = 0 To idS.Count - 1

                'if next unit depth is not set and reaper is type of column and is lasst unit then Next Unit depth is either endDepth if totl depth is empty or 0, or Total depth

                If Not IsNothing(b.TotalDepth) Then
                    If b.TotalDepth > 0 Then
                        LastuNext = CDbl(b.TotalDepth)
                    Else
                        LastuNext = EndDepth
                    End If
                Else
                    LastuNext = EndDepth
                End If

                ' For every unit but the last, the following unit's start overrides the fallback
                ' just computed.
                If i < LastIndex Then
                    LastuNext = s(idS(i + 1)).StartDepth
                End If

                Me.DrawMaterialGraphicSingleUnit(g, s(idS(i)), c, xC, yo, hStart, StartDepth, EndDepth, t, IsLastCol, Xo, LastuNext)
            Next
        End Sub
        ''' <summary>
        ''' Draws one unit's rectangle clipped to the window. A unit with no positive EndDepth ends
        ''' at NextUnitDepth. Window 30 to 60: a unit from 25 to 40 is drawn from 30 to 40; a unit
        ''' from 50 with no end and the next unit at 70 is drawn from 50 to 60. A unit starting
        ''' exactly at EndDepth passes the inclusive test and gets a rectangle of zero height on the
        ''' bottom edge.
        ''' </summary>
        Public Sub DrawMaterialGraphicSingleUnit(ByRef g As Graphics, ByRef s As MOD_GeologicalUnit.GeologicalUnit, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate, ByRef IsLastColumn As Boolean, ByRef Xo As Integer, ByRef NextUnitDepth As Double)
            'we draw from start depth To EndDepth
            Dim toDraw As Boolean
            Dim actuSTartDepth As Double
            Dim actuEndDepth As Double
            'Implementation of the Auto Generated End Depth only valid for Surface Soil or Last Unit
            Dim EndDepthNoAccount As Double = s.EndDepth

            If EndDepthNoAccount <= 0.0 Then
                EndDepthNoAccount = NextUnitDepth
            End If


            If ValIsWithin(s.StartDepth, StartDepth, EndDepth) Then
                toDraw = True
                actuSTartDepth = s.StartDepth
                actuEndDepth = Math.Min(EndDepthNoAccount, EndDepth)
            Else
                ' A unit that started above the window is drawn from the window top only if it
                ' still reaches below it.
                If s.StartDepth < StartDepth And EndDepthNoAccount > StartDepth Then
                    toDraw = True
                    actuSTartDepth = StartDepth
                    actuEndDepth = Math.Min(EndDepthNoAccount, EndDepth)
                End If

            End If


            If toDraw Then
                Dim r As New Rectangle

                Dim wi As Integer = c.Width
                ' The last column is widened to the page edge like its header and border.
                If IsLastColumn Then
                    wi = (t.Width + Xo) - xC
                End If

                Dim yS As Double = yo + hStart + (actuSTartDepth - StartDepth) * SCLY(t)
                Dim yE As Double = yo + hStart + (actuEndDepth - StartDepth) * SCLY(t)

                r.X = xC
                r.Y = yS
                r.Width = wi
                r.Height = yE - yS
                ' A hatch tag fills with a texture brush from HatchPatternStorage in the unit's
                ' fore colour on a transparent background; with no tag the rectangle is filled
                ' with the unit's back colour.
                If s.MaterialHatchTag <> "" Then
                    Dim myTextBrush As TextureBrush = HatchPatternStorage.GetTextureBrushFromPattern(s.MaterialHatchTag, s.ForeColor, Drawing.Color.Transparent, 1)
                    g.FillRectangle(myTextBrush, r)
                    g.DrawRectangle(Pens.Black, r)
                Else
                    Dim myTextBrush As New SolidBrush(s.BackColor)
                    g.FillRectangle(myTextBrush, r)
                    g.DrawRectangle(Pens.Black, r)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Both ends are included, so a value equal to either window bound counts as inside.
        ''' </summary>
        Public Function ValIsWithin(ByRef val As Double, ByRef startDepth As Double, ByRef endDepth As Double) As Boolean
            If val >= startDepth And val <= endDepth Then
                Return True
            Else
                Return False
            End If
        End Function


#End Region
#Region "tests"
        'Draw Geotest Column Here
        Public Function ReturnTestListOnBoring(ByRef b As MOD_BoringClass.Boring, ByRef gb As MOD_GeoTestProject.GeoBaseProject, ByVal Bindex As Integer, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn) As List(Of MOD_GeotechTest.GeotechTest)
            'We aggregate the tests in a given column in a full list
            Dim ll As New List(Of MOD_GeotechTest.GeotechTest)
            ' Each flag turns on one test list from the project; the column's first sub-item code
            ' picks the flags, and tests are kept only when their BoringIndex equals Bindex. The
            ' result follows the order of the list checks below, so tests from different lists are
            ' not sorted by depth.
            Dim At As Boolean
            Dim Vs As Boolean
            Dim oc As Boolean
            Dim PP As Boolean
            Dim tx As Boolean
            Dim UU As Boolean
            Dim DS As Boolean
            Dim CS As Boolean
            Dim dens As Boolean
            ' Codes 15 to 18 take the Atterberg list; 13 and 14 take the vane, pocket
            ' penetrometer, triaxial, UU and direct shear lists; 19 and 20 take the density list;
            ' 21 takes the sieve list. Any other code gathers nothing.
            Select Case c.SubItemType(0)
                Case 15, 16, 17, 18
                    At = True
                Case 13, 14
                    Vs = True
                    PP = True
                    tx = True
                    UU = True
                    DS = True
                Case 19
                    dens = True
                Case 20
                    dens = True
                Case 21
                    CS = True
            End Select

            If At Then
                For Each MyTest As MOD_GeotechTest.GeotechTest In gb.AtterbergLimits
                    If MyTest.BoringIndex = Bindex Then
                        ll.Add(MyTest)
                    End If
                Next
            End If
            If Vs Then
                For Each MyTest As MOD_GeotechTest.GeotechTest In gb.FieldVaneTests
                    If MyTest.BoringIndex = Bindex Then
                        ll.Add(MyTest)
                    End If
                Next
            End If
            If oc Then
                For Each MyTest As MOD_GeotechTest.GeotechTest In gb.OCRprofiles
                    If MyTest.BoringIndex = Bindex Then
                        ll.Add(MyTest)
                    End If
                Next
            End If
            If PP Then
                For Each MyTest As MOD_GeotechTest.GeotechTest In gb.PocketPenetrometer
                    If MyTest.BoringIndex = Bindex Then
                        ll.Add(MyTest)
                    End If
                Next
            End If
            If tx Then
                For Each MyTest As MOD_GeotechTest.GeotechTest In gb.TriaxialTests
                    If MyTest.BoringIndex = Bindex Then
                        ll.Add(MyTest)
                    End If
                Next
            End If
            If UU Then
                For Each MyTest As MOD_GeotechTest.GeotechTest In gb.UU_Tests
                    If MyTest.BoringIndex = Bindex Then
                        ll.Add(MyTest)
                    End If
                Next
            End If
            If DS Then
                For Each MyTest As MOD_GeotechTest.GeotechTest In gb.DirectShear
                    If MyTest.BoringIndex = Bindex Then
                        ll.Add(MyTest)
                    End If
                Next
            End If
            If CS Then
                For Each MyTest As MOD_GeotechTest.GeotechTest In gb.SieveTests
                    If MyTest.BoringIndex = Bindex Then
                        ll.Add(MyTest)
                    End If
                Next
            End If

            If dens Then
                For Each MyTest As MOD_GeotechTest.GeotechTest In gb.DensityTests
                    If MyTest.BoringIndex = Bindex Then
                        ll.Add(MyTest)
                    End If
                Next
            End If

            Return ll
        End Function
        ''' <summary>
        ''' Gathers the column's tests for this boring and draws each one; with no matching tests
        ''' the column is left empty.
        ''' </summary>
        Public Sub DrawTestValuesOnBoring(ByRef g As Graphics, ByRef gt As MOD_GeoTestProject.GeoBaseProject, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef b As MOD_BoringClass.Boring, ByRef bindex As Integer, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate)
            Dim lisTest As New List(Of MOD_GeotechTest.GeotechTest)
            lisTest = Me.ReturnTestListOnBoring(b, gt, bindex, c)
            If lisTest.Count = 0 Then Exit Sub
            Me.DrawTestValues(g, lisTest, c, xC, yo, hStart, StartDepth, EndDepth, t)
        End Sub
        Public Sub DrawTestValues(ByRef g As Graphics, ByRef sl As List(Of MOD_GeotechTest.GeotechTest), ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate)
            For Each s As MOD_GeotechTest.GeotechTest In sl
                Me.DrawTestValue(g, s, c, xC, yo, hStart, StartDepth, EndDepth, t)
            Next
        End Sub
        ''' <summary>
        ''' Writes one test's value at its depth when the depth lies in the window, both ends
        ''' included. The column's first sub-item code picks the value code to read with
        ''' GetValByType; a negative value means nothing is drawn. Numeric results become text
        ''' through the implicit conversion of Math.Round.
        ''' </summary>
        Public Sub DrawTestValue(ByRef g As Graphics, ByRef s As MOD_GeotechTest.GeotechTest, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate)
            Dim MyText As String
            If s.Position.Depth < StartDepth Then Exit Sub
            If s.Position.Depth > EndDepth Then Exit Sub
            Dim MyFont As Font = c.MyFont

            Select Case c.SubItemType(0)
                Case 18 'Atterberg Limits
                    ' Only test types 6, 0 and 1 produce the combined slash-separated text; other
                    ' test types are left out of this column.
                    If s.TestType <> 6 And s.TestType <> 0 And s.TestType <> 1 Then Exit Sub
                    MyText = Me.SynthesizeAtterbergTableVal(s)
                Case 16
                    Dim val As Double = s.GetValByType(8)
                    If val < 0 Then Exit Sub
                    MyText = Math.Round(val, 1)
                Case 17
                    Dim val As Double = s.GetValByType(13)
                    If val < 0 Then Exit Sub
                    MyText = Math.Round(val, 1)

                Case 15
                    Dim val As Double = s.GetValByType(7)
                    If val < 0 Then Exit Sub
                    MyText = Math.Round(val, 1)

                Case 13 'OCTx
                    Dim val As Double = s.GetValByType(16)
                    If val < 0 Then Exit Sub
                    ' Codes 13 and 20 round to the project's RoundF digits; the other numeric
                    ' codes round to one decimal.
                    MyText = Math.Round(val, MOD_3D_Project.GeneralInfo.RoundF)
                Case 14 'UU
                    ' Code 14 writes the test's short designation, but only for a test type
                    ' contained in the test's own list of strength test types.
                    If s.ReturnListOfStrengthTestTypes.Contains(s.TestType) Then
                        MyText = s.ReturnQuickDesignation(s.TestType)
                    End If
                Case 20
                    Dim val As Double = s.GetValByType(22)
                    If val < 0 Then Exit Sub
                    MyText = Math.Round(val, MOD_3D_Project.GeneralInfo.RoundF)
                Case 19 'Density field
                    Dim val As Double = s.GetValByType(25)
                    If val < 0 Then Exit Sub
                    MyText = Math.Round(val, 1)
                Case 21
                    Dim val As Double = s.GetValByType(29)
                    If val < 0 Then Exit Sub
                    MyText = Math.Round(val, 1)
            End Select


            If MyText <> "" Then
                ' Text is anchored at the test depth with no overlap check, so tests at nearby
                ' depths can overprint each other.
                Dim yText As Double = yo + hStart + (s.Position.Depth - StartDepth) * SCLY(t)
                Dim r As New RectangleF
                r.X = xC + 2
                r.Width = c.Width - 4
                r.Y = yText
                r.Height = g.MeasureString(MyText, MyFont).Height
                g.DrawString(MyText, MyFont, Brushes.Black, r)
                Me.AddViewItemFromRect(c, r, s)
            End If

        End Sub
        ''' <summary>
        ''' Builds the text as the values read with codes 8, 13 and 7, each rounded to one decimal
        ''' and joined by slashes. A missing leading value leaves a space: 45.26, missing, 30 gives
        ''' "45.3/ /30"; a missing last value leaves the text ending in a slash. The result starts
        ''' as Nothing, which concatenation treats as empty.
        ''' </summary>
        Public Function SynthesizeAtterbergTableVal(ByRef s As MOD_GeotechTest.GeotechTest) As String

            Dim PL As Double = s.GetValByType(13)
            Dim ML As Double = s.GetValByType(7)
            Dim LL As Double = s.GetValByType(8)

            PL = Math.Round(PL, 1)
            ML = Math.Round(ML, 1)
            LL = Math.Round(LL, 1)

            If LL >= 0 Then
                SynthesizeAtterbergTableVal &= CStr(LL) & "/"
            Else
                SynthesizeAtterbergTableVal &= " /"
            End If

            If PL >= 0 Then
                SynthesizeAtterbergTableVal &= CStr(PL) & "/"
            Else
                SynthesizeAtterbergTableVal &= " /"
            End If

            If ML >= 0 Then
                SynthesizeAtterbergTableVal &= CStr(ML)
            Else
                SynthesizeAtterbergTableVal &= "" 'avoid void 
            End If


        End Function

#End Region

#Region "CoLuMntOolS"
        ''' <summary>
        ''' Returns the text for one cell of a depth table given the column type, a sub-type and the
        ''' depth interval depth1 to depth2. Type 5 with sub-type 22 gives the boring name, type 0
        ''' the depth of gt, type 2 a sample name, type 3 a unit header or note, type 4 a test
        ''' value. Any case that finds nothing returns Nothing, because MyStr is never given a
        ''' starting value.
        ''' </summary>
        Public Shared Function ReturnBoringDataAtDepth(ByRef B As MOD_BoringClass.Boring, ByRef iB As Integer, ByRef depth1 As Double, ByRef depth2 As Double, ByRef colType As Integer, ByVal colSubTyp As Integer, ByRef gb As MOD_GeoTestProject.GeoBaseProject, Optional ByRef gt As MOD_GeotechTest.GeotechTest = Nothing) As String
            'First we will gather anything acaptable case
            Dim MyStr As String
            Dim index As Integer = -1
            Select Case colType
                Case 5
                    ' Only this branch checks for a missing boring; types 2 and 3 read B directly.
                    If B Is Nothing Then Return MyStr
                    Select Case colSubTyp
                        Case 22
                            MyStr = B.Name
                            Return MyStr
                    End Select
                Case 0 'depth
                    If gt IsNot Nothing Then
                        MyStr = gt.Position.Depth
                    End If

                Case 2 'samples
                    Dim s As MOD_BoreholeSample.BoreHoleSample
                    ' The first sample in list order wins if depth1 lies in it, depth2 lies in it,
                    ' or it lies wholly inside the interval.
                    For Each bs As MOD_BoreholeSample.BoreHoleSample In B.Samples
                        If depth1 <= bs.EndDepth And depth1 >= bs.StartDepth Then
                            s = bs
                            Exit For
                        End If
                        If depth2 <= bs.EndDepth And depth2 >= bs.StartDepth Then
                            s = bs
                            Exit For
                        End If
                        If depth1 < bs.StartDepth And depth2 > bs.EndDepth Then
                            s = bs
                            Exit For
                        End If
                    Next
                    If s IsNot Nothing Then
                        ' Only sub-type 0 produces text here; a matched sample with any other
                        ' sub-type returns Nothing.
                        Select Case colSubTyp
                            Case 0 'name
                                MyStr = s.Name
                        End Select
                    End If
                Case 3 'GeoUnit
                    Dim u As MOD_GeologicalUnit.GeologicalUnit = Nothing


                    If B.GeoUnits.Count = 0 Then Return MyStr
                    Dim newList As New List(Of Integer)
                    newList = MOD_GeologicalUnit.GeologicalUnit.ReturnSortedItemIndexes(B.GeoUnits)
                    Dim LastIndex As Integer = newList.Count - 1
                    ' Scanning the index list from its end picks the last unit whose start is at
                    ' or above depth1: starts 0, 5 and 12 with depth1 7 give the unit at 5.
                    For index = LastIndex To 0 Step -1
                        If depth1 >= B.GeoUnits(newList(index)).StartDepth Then
                            u = B.GeoUnits(newList(index))
                            Exit For
                        End If
                    Next
                    If u IsNot Nothing Then
                        MyStr = u.Header
                        ' The first note of that unit whose depth lies in the interval, ends
                        ' included, replaces the header; without one the header is returned.
                        For Each n As MOD_GeologicalUnit.GeoNote In u.GeoNotes
                            If n.Depth <= depth2 And n.Depth >= depth1 Then
                                MyStr = n.Note
                                Return MyStr
                            End If
                        Next
                    End If

                Case 4 ' Test
                    Dim IsAtterberg As Boolean
                    Dim Lint As New List(Of Integer)
                    ' Maps the sub-type to the single value code passed to the project query;
                    ' sub-types without a case leave the list empty. Sub-type 14 also sets
                    ' IsAtterberg, which makes the result the short designation of gt instead of a
                    ' number.
                    Select Case colSubTyp
                        Case 16
                            Lint.Add(8)
                        Case 15
                            Lint.Add(7)
                        Case 19
                            Lint.Add(25)
                        Case 21
                            Lint.Add(29)
                        Case 17
                            Lint.Add(13)
                        Case 20
                            Lint.Add(22)
                        Case 13
                            Lint.Add(16)
                        Case 23
                            Lint.Add(19)
                        Case 14
                            Lint.Add(16)
                            IsAtterberg = True

                    End Select
                    Dim l As New List(Of MOD_GeotechTest.GeotechTest)
                    ' The query gets this boring index, the interval and the value codes; only the
                    ' first test returned is used.
                    l = gb.ReturnTestListAtBoringAndDepth(iB, depth1, depth2, Lint)
                    If l IsNot Nothing Then
                        If l.Count > 0 Then
                            If IsAtterberg Then
                                If gt IsNot Nothing Then
                                    MyStr = gt.ReturnQuickDesignation(gt.TestType)
                                    Return MyStr
                                End If

                            Else
                                Dim val1 As Double = l(0).GetValByType(Lint(0))
                                ' Rounding digits depend on the value code; a negative value
                                ' leaves the result as Nothing.
                                Dim round As Integer = MOD_SoilStatPoint.SoilStatPoint.ReturnRoundDigits(Lint(0))
                                If val1 >= 0 Then
                                    MyStr = Math.Round(val1, round)
                                End If
                            End If
                        End If
                    End If
            End Select


            Return MyStr
        End Function
        ''' <summary>
        ''' Lists sub-type descriptions for a column type: types 2 and 5 give 25 entries for codes 0
        ''' to 24, type 4 gives 46 entries for codes 0 to 45. Every other type returns Nothing, so
        ''' callers must handle that.
        ''' </summary>
        Public Shared Function ReturnColSubTypeList(ByRef colType As Integer) As List(Of String)
            Select Case colType
                Case 2, 5
                    Dim ls As New List(Of String)
                    For n As Integer = 0 To 24
                        ls.Add(BoreholeColumn.ReturnSubTypeDescription(n))
                    Next
                    Return ls
                Case 4
                    Dim ls As New List(Of String)
                    For n As Integer = 0 To 45
                        ls.Add(SoilStatPoint.GetInputDescription(n, False))
                    Next
                    Return ls
                Case 0 'Depth To
                Case 1 'Empty Column
            End Select
            Return Nothing
        End Function

#End Region

#Region "HeaderFooter"
        ''' <summary>
        ''' Boxes are drawn in list order, so a later box covers any earlier box it overlaps.
        ''' </summary>
        Public Sub DrawHeaderBoxes(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef ht As List(Of MOD_BoreholeLogTemplate.HeaderBox), ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate, ByRef IsFirstPage As Boolean, ByRef MyPen As Pen, ByRef gb As MOD_GeoTestProject.GeoBaseProject, ByRef b As MOD_BoringClass.Boring, ByRef PageNo As Integer, ByRef Npages As Integer, IsPrintView As Boolean)
            For Each s2 In ht
                Me.DrawHeaderBox(g, Xo, Yo, s2, t, IsFirstPage, MyPen, gb, b, PageNo, Npages, IsPrintView)
            Next
        End Sub
        ''' <summary>
        ''' Draws one header box and its texts. Placement 1 draws only on the first page, 2 only on
        ''' later pages, any other value on every page; a box flagged for print only is drawn only
        ''' in the print view.
        ''' </summary>
        Public Sub DrawHeaderBox(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef ht As MOD_BoreholeLogTemplate.HeaderBox, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate, ByRef IsFirstPage As Boolean, ByRef MyPen As Pen, ByRef gb As MOD_GeoTestProject.GeoBaseProject, ByRef b As MOD_BoringClass.Boring, ByRef PageNo As Integer, ByRef Npages As Integer, IsPrintView As Boolean)
            Select Case ht.Placement
                Case 1 'on first page only
                    If IsFirstPage = False Then Exit Sub 'if is not first page then do nothing
                Case 2 'on second page only
                    If IsFirstPage = True Then Exit Sub
            End Select
            If Not ht.OnPrintVersionOnly OrElse IsPrintView Then

                Dim Y As Integer
                Dim X As Integer
                Dim Wi As Integer
                Dim He As Integer

                Y = Yo + ht.Rect.Y
                X = Xo + ht.Rect.X
                Wi = ht.Rect.Width
                He = ht.Rect.Height
                ' A box that merges columns ignores its own X, Y and width and spans from the left
                ' of column C1 to the right of column C2, with its top at the top of C1's header
                ' for this page. ColumnPT X values 0, 40, 100 and widths 40, 60, 80 with C1 = 1
                ' and C2 = 2 give X1 = Xo + 40 and X2 = Xo + 180, a width of 140. The height still
                ' comes from the box's own rectangle.
                If ht.IsMergingColumns Then
                    Y = Yo + t.ColumnStartY
                    Dim X1 As Integer = Xo + Me.ColumnPT(ht.C1).X
                    Dim X2 As Integer = Xo + Me.ColumnPT(ht.C2).X + t.Columns(ht.C2).Width
                    If IsFirstPage Then
                        Y -= t.Columns(ht.C1).HeaderHeight
                    Else
                        Y -= t.Columns(ht.C1).HeaderHeight2ndPage
                    End If
                    Wi = X2 - X1
                    X = X1
                End If

                Dim Rect As New Rectangle
                Rect.X = X
                Rect.Y = Y
                Rect.Width = Wi
                Rect.Height = He
                If ht.IsMergingColumns Then
                    ' The white fill hides the column header text underneath, which is why Draw
                    ' draws the columns first.
                    g.FillRectangle(Brushes.White, Rect)
                End If

                g.DrawRectangle(MyPen, Rect)

                For Each tx As MOD_BoreholeLogTemplate.AdjustableText In ht.Texts
                    ' Each text is placed relative to the box's top-left corner and receives the
                    ' project, boring and page numbers; no test is passed here.
                    tx.Draw(g, X, Y, Brushes.Black, gb, b, PageNo, Npages, Nothing, Nothing)
                Next
            End If

        End Sub
        ''' <summary>
        ''' Same as DrawHeaderBoxes but hands the single test gt on to every box.
        ''' </summary>
        Public Sub DrawHeaderBoxesGeotest(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef ht As List(Of MOD_BoreholeLogTemplate.HeaderBox), ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate, ByRef IsFirstPage As Boolean, ByRef MyPen As Pen, ByRef gb As MOD_GeoTestProject.GeoBaseProject, ByRef b As MOD_BoringClass.Boring, ByRef PageNo As Integer, ByRef Npages As Integer, IsPrintView As Boolean, ByRef gt As MOD_GeotechTest.GeotechTest)
            For Each s2 In ht
                Me.DrawHeaderBoxGeoTest(g, Xo, Yo, s2, t, IsFirstPage, MyPen, gb, b, PageNo, Npages, IsPrintView, gt)
            Next
        End Sub
        ''' <summary>
        ''' Identical layout to DrawHeaderBox; the only difference is that gt is passed to each
        ''' text's Draw.
        ''' </summary>
        Public Sub DrawHeaderBoxGeoTest(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef ht As MOD_BoreholeLogTemplate.HeaderBox, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate, ByRef IsFirstPage As Boolean, ByRef MyPen As Pen, ByRef gb As MOD_GeoTestProject.GeoBaseProject, ByRef b As MOD_BoringClass.Boring, ByRef PageNo As Integer, ByRef Npages As Integer, IsPrintView As Boolean, ByRef gt As MOD_GeotechTest.GeotechTest)
            Select Case ht.Placement
                Case 1 'on first page only
                    If IsFirstPage = False Then Exit Sub 'if is not first page then do nothing
                Case 2 'on second page only
                    If IsFirstPage = True Then Exit Sub
            End Select
            If Not ht.OnPrintVersionOnly OrElse IsPrintView Then

                Dim Y As Integer
                Dim X As Integer
                Dim Wi As Integer
                Dim He As Integer

                Y = Yo + ht.Rect.Y
                X = Xo + ht.Rect.X
                Wi = ht.Rect.Width
                He = ht.Rect.Height
                If ht.IsMergingColumns Then
                    Y = Yo + t.ColumnStartY
                    Dim X1 As Integer = Xo + Me.ColumnPT(ht.C1).X
                    Dim X2 As Integer = Xo + Me.ColumnPT(ht.C2).X + t.Columns(ht.C2).Width
                    If IsFirstPage Then
                        Y -= t.Columns(ht.C1).HeaderHeight
                    Else
                        Y -= t.Columns(ht.C1).HeaderHeight2ndPage
                    End If
                    Wi = X2 - X1
                    X = X1
                End If

                Dim Rect As New Rectangle
                Rect.X = X
                Rect.Y = Y
                Rect.Width = Wi
                Rect.Height = He
                If ht.IsMergingColumns Then
                    g.FillRectangle(Brushes.White, Rect)
                End If

                g.DrawRectangle(MyPen, Rect)

                For Each tx As MOD_BoreholeLogTemplate.AdjustableText In ht.Texts
                    tx.Draw(g, X, Y, Brushes.Black, gb, b, PageNo, Npages, gt, Nothing)
                Next
            End If

        End Sub
#End Region

#Region "PiezometerDrawing"

        ''' <summary>
        ''' Draws a piezometer installation in passes so later types sit on top: segment types 4, 10
        ''' and 5 first, then 0, 1 and 8, then 2, 3, 9, 6 and 7, and finally a note for every
        ''' segment. Segment types outside these sets get no shape but can still get a note. A
        ''' missing installation or one with no segments draws nothing.
        ''' </summary>
        Public Sub DrawPiezometerInstall(ByRef g As Graphics, ByRef p As MOD_PiezometerInstall.PiezometerInstall, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate, ByRef PageNo As Integer)
            Dim BackSegmentsDrawn As Boolean
            Dim WaterCurtainsDrawn As Boolean
            If p Is Nothing Then Exit Sub
            If p.Segs.Count = 0 Then Exit Sub

            'Draw Water Curtains first
            For Each s As MOD_PiezometerInstall.PiezometerSeg In p.Segs
                BackSegmentsDrawn = False
                Select Case s.TYPE
                    Case 4 'grey water curtain
                        BackSegmentsDrawn = True
                    Case 10 'Orange Water Curtain
                        BackSegmentsDrawn = True
                    Case 5
                        BackSegmentsDrawn = True
                End Select
                If BackSegmentsDrawn = True Then
                    'We draw Just the backgrounds for everyone
                    DrawPiezometerSegment(g, s, c, xC, yo, hStart, StartDepth, EndDepth, t)
                End If
            Next


            'Draw Other Segments
            For Each s As MOD_PiezometerInstall.PiezometerSeg In p.Segs
                BackSegmentsDrawn = False
                Select Case s.TYPE
                    Case 0 'backfill
                        BackSegmentsDrawn = True
                    Case 1 'Filter
                        BackSegmentsDrawn = True
                    Case 8 'Filter
                        BackSegmentsDrawn = True
                End Select
                If BackSegmentsDrawn = True Then
                    DrawPiezometerSegment(g, s, c, xC, yo, hStart, StartDepth, EndDepth, t)
                End If
            Next

            For Each s As MOD_PiezometerInstall.PiezometerSeg In p.Segs
                WaterCurtainsDrawn = False
                Select Case s.TYPE
                    Case 2 'Black sand
                        WaterCurtainsDrawn = True
                    Case 3 'backEmbankment
                        WaterCurtainsDrawn = True
                    Case 9 'Filter Slurry
                        WaterCurtainsDrawn = True
                    Case 6 'Rounded Sand
                        WaterCurtainsDrawn = True
                    Case 7 'Bentonita
                        WaterCurtainsDrawn = True
                End Select
                If WaterCurtainsDrawn Then
                    DrawPiezometerSegment(g, s, c, xC, yo, hStart, StartDepth, EndDepth, t)
                End If
            Next
            'draw Notes

            Dim wNote As Integer = 60
            Dim xp As Integer
            ' Notes start at wNote plus 15 pixels right of the column edge, and each arrow starts
            ' at the right side of its own segment's shape as given by PiezometerSegmentArrowX.
            For Each s As MOD_PiezometerInstall.PiezometerSeg In p.Segs
                xp = PiezometerSegmentArrowX(g, s, c, xC, yo, hStart, StartDepth, EndDepth)
                DrawPiezometerNoteWithArrow(g, s, c, xC, yo, hStart, StartDepth, EndDepth, PageNo, wNote, xp, t)
            Next

        End Sub

        ''' <summary>
        ''' Draws one segment inside a 60-pixel-wide boring at the left of the column, clipped to
        ''' the window. Narrow parts are centred on the boring and shifted right by the segment's
        ''' Offset in pixels: back fill with width 16 starts at xC + 30 − 8 + offset = xC + 22 +
        ''' offset. Segments ending at or above StartDepth, or starting at or below EndDepth, are
        ''' skipped.
        ''' </summary>
        Public Sub DrawPiezometerSegment(ByRef g As Graphics, ByRef s As MOD_PiezometerInstall.PiezometerSeg, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate)
            If s.EndDepth <= StartDepth Then Exit Sub
            If s.StartDepth >= EndDepth Then Exit Sub
            Dim w As Integer
            Dim WC As Integer
            Dim y As Double
            Dim H As Double
            Dim rect As New Rectangle

            WC = 60 'Width of Boring
            w = 60

            ' The top is clamped to the window top and the bottom to the window end: a segment
            ' from 20 to 40 on a window from 30 to 60 at 10 pixels per unit starts at the data top
            ' and is 100 pixels tall.
            y = yo + hStart + Math.Max(s.StartDepth - StartDepth, 0) * SCLY(t)
            H = yo + hStart + (Math.Min(s.EndDepth, EndDepth) - StartDepth) * SCLY(t) - y
            Dim offset As Integer = 0
            ' An unset offset counts as zero.
            If s.Offset IsNot Nothing Then
                offset = CInt(s.Offset)
            End If

            Select Case s.TYPE
                Case 0 'back fill
                    Dim MyPen As New Pen(Color.Black, 2)
                    Dim MyB As New SolidBrush(Color.White)
                    w = 16
                    rect.X = xC + WC / 2 - w / 2 + offset
                    rect.Y = y
                    rect.Width = w
                    rect.Height = H
                    Me.DrawRectanglePiezSeg(g, rect, MyPen, MyB, s)
                Case 1 'filter
                    Dim MyPen As New Pen(Color.Black, 2)
                    Dim MyB As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.Horizontal, Color.Black, Color.White)
                    w = 16
                    rect.X = xC + WC / 2 - w / 2 + offset
                    rect.Y = y
                    rect.Width = w
                    rect.Height = H
                    Me.DrawRectanglePiezSeg(g, rect, MyPen, MyB, s)
                Case 2 'black sand
                    Dim MyPen As New Pen(Color.Black, 1)
                    Dim MyB As New SolidBrush(Color.Black)
                    rect.X = xC
                    rect.Y = y
                    rect.Width = WC
                    rect.Height = H
                    Me.DrawRectanglePiezSeg(g, rect, MyPen, MyB, s)

                Case 3 'backEmbankmet

                    Dim MyPen As New Pen(Color.Black, 2)
                    Dim MyB As New SolidBrush(Color.White)
                    w = 22
                    rect.X = xC + WC / 2 - w / 2 + offset
                    rect.Y = y
                    rect.Width = w
                    rect.Height = H
                    Me.DrawRectanglePiezSeg(g, rect, MyPen, MyB, s)
                Case 4 'Grey WAter curtain

                    Dim MyPen As New Pen(Color.Black, 1)
                    Dim MyB As New SolidBrush(Color.LightGray)

                    rect.X = xC
                    rect.Y = y
                    rect.Width = WC
                    rect.Height = H
                    Me.DrawRectanglePiezSeg(g, rect, MyPen, MyB, s)

                Case 5 'StrongWaterCurtain

                    Dim MyPen As New Pen(Color.Black, 1)
                    Dim MyB As New SolidBrush(Color.Blue)

                    rect.X = xC
                    rect.Y = y
                    rect.Width = WC
                    rect.Height = H
                    Me.DrawRectanglePiezSeg(g, rect, MyPen, MyB, s)

                Case 6 'Rounded Sand Column

                    Dim MyPen As New Pen(Color.Black, 2)
                    Dim MyB As New SolidBrush(Color.Black)

                    w = 5
                    ' This 5-pixel bar sits left of the centre line: xC + 30 − 5 − 8 + offset puts
                    ' it from xC + 17 to xC + 22 with no offset.
                    rect.X = xC + WC / 2 - w + offset - 8
                    rect.Y = y
                    rect.Width = w
                    rect.Height = H
                    Me.DrawRectanglePiezSeg(g, rect, MyPen, MyB, s)

                Case 7 'Bentonita plug

                    ' A fixed-size five-point outline that ignores the segment height: a 20-pixel
                    ' top edge, the right side 10 pixels down, a slanted edge to the left side 20
                    ' pixels down, then up the left side to 10 pixels and closed back to the
                    ' top-left corner.
                    Dim pts(4) As Point
                    w = 20
                    pts(0).X = xC + WC / 2 - w / 2 + offset
                    pts(0).Y = y
                    pts(1).X = pts(0).X + w
                    pts(1).Y = y
                    pts(2).X = pts(1).X
                    pts(2).Y = pts(1).Y + 10
                    pts(3).X = xC + WC / 2 - w / 2 + offset
                    pts(3).Y = y + w
                    pts(4).X = pts(0).X
                    pts(4).Y = pts(2).Y
                    Dim MyPen As New Pen(Color.Black, 1)
                    Dim MyB As New SolidBrush(Color.White)
                    Dim grp As New Drawing2D.GraphicsPath
                    grp.AddLines(pts)
                    grp.CloseFigure()
                    Me.DrawPathPiezSeg(g, grp, MyPen, MyB, s)

                Case 8 'Cement Injected Ring
                    Dim MyPen As New Pen(Color.Black, 2)
                    Dim MyB As New SolidBrush(Color.White)
                    w = 4
                    rect.X = xC + WC / 2 - w / 2 + offset
                    rect.Y = y
                    rect.Width = w
                    rect.Height = H
                    Me.DrawRectanglePiezSeg(g, rect, MyPen, MyB, s)
                Case 9 'SlurryHatchedFilter

                    ' A fixed 16-pixel triangle that ignores the segment height: the top edge and
                    ' a point 16 pixels below the top-left corner.
                    Dim pts(2) As Point
                    w = 16
                    pts(0).X = xC + WC / 2 - w / 2 + offset
                    pts(0).Y = y
                    pts(1).X = pts(0).X + w
                    pts(1).Y = y
                    pts(2).X = xC + WC / 2 - w / 2 + offset
                    pts(2).Y = y + w
                    Dim MyPen As New Pen(Color.Black, 1)
                    Dim MyB As New SolidBrush(Color.Black)
                    Dim grp As New Drawing2D.GraphicsPath
                    grp.AddLines(pts)
                    grp.CloseFigure()
                    Me.DrawPathPiezSeg(g, grp, MyPen, MyB, s)
                Case 10 'Orange Water Curtains
                    Dim MyPen As New Pen(Color.Black, 1)
                    Dim MyB As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.Percent30, Color.Orange, Color.White)


                    rect.X = xC
                    rect.Y = y
                    rect.Width = WC
                    rect.Height = H
                    Me.DrawRectanglePiezSeg(g, rect, MyPen, MyB, s)
            End Select



        End Sub
        ''' <summary>
        ''' Returns the x of the right side of a segment's shape relative to the column edge, where
        ''' its note arrow begins. Centred shapes give 30 + width/2 + offset, so back fill with no
        ''' offset gives 38; full-width types give 60, and so does any type without a case. The
        ''' widths repeat those in DrawPiezometerSegment, so both must change together.
        ''' </summary>
        Public Function PiezometerSegmentArrowX(ByRef g As Graphics, ByRef s As MOD_PiezometerInstall.PiezometerSeg, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double) As Integer
            Dim w As Integer
            Dim WC As Integer
            WC = 60 'Width of Boring
            w = 60

            Dim offset As Integer = 0
            If s.Offset IsNot Nothing Then
                offset = CInt(s.Offset)
            End If
            PiezometerSegmentArrowX = WC
            Select Case s.TYPE
                Case 0 'back fill
                    w = 16
                    PiezometerSegmentArrowX = WC / 2 + w / 2 + offset
                Case 1 'filter
                    w = 16
                    PiezometerSegmentArrowX = WC / 2 + w / 2 + offset
                Case 2 'black sand
                    Return WC
                Case 3 'backEmbankmet

                    Dim MyPen As New Pen(Color.Black, 2)
                    Dim MyB As New SolidBrush(Color.White)
                    w = 22
                    PiezometerSegmentArrowX = WC / 2 + w / 2 + offset
                Case 4 'Grey WAter curtain

                    Return WC

                Case 5 'StrongWaterCurtain
                    Return WC
                Case 6 'Rounded Sand Column
                    w = 5
                    ' For the offset bar this is its right side: 30 + offset − 8, so 22 with no
                    ' offset.
                    PiezometerSegmentArrowX = WC / 2 + offset - 8
                Case 7 'Bentonita plug
                    w = 20
                    PiezometerSegmentArrowX = WC / 2 + w / 2 + offset
                Case 8 'Cement Injected Ring
                    w = 4
                    PiezometerSegmentArrowX = WC / 2 + w / 2 + offset
                Case 9 'SlurryHatchedFilter
                    w = 16
                    PiezometerSegmentArrowX = WC / 2 + w / 2 + offset
                Case 10 'Orange Water Curtains
                    Return WC
            End Select

        End Function
        ''' <summary>
        ''' Fills and then outlines the rectangle and records it as a hit region with item type 8
        ''' and the segment type as its sub-item, so a click can find the segment.
        ''' </summary>
        Public Sub DrawRectanglePiezSeg(ByRef g As Graphics, ByRef rectF As Rectangle, ByRef MyPen As Pen, ByRef MyB As Brush, ByRef o As MOD_PiezometerInstall.PiezometerSeg)
            If MyB IsNot Nothing Then g.FillRectangle(MyB, rectF)
            If MyPen IsNot Nothing Then g.DrawRectangle(MyPen, rectF)

            Dim item As New BoreholeViewItem
            item.ItemType = 8
            item.SubItem.Add(o.TYPE)
            item.MyDetectPath.GRP = New Drawing2D.GraphicsPath
            item.MyDetectPath.GRP.AddRectangle(New Rectangle With {.X = rectF.X, .Y = rectF.Y, .Width = rectF.Width, .Height = rectF.Height})
            item.Value = o
            Me.Items.Add(item)
        End Sub
        ''' <summary>
        ''' Path version of the rectangle drawer; the whole shape outline is copied into the hit
        ''' region.
        ''' </summary>
        Public Sub DrawPathPiezSeg(ByRef g As Graphics, ByRef grp As Drawing2D.GraphicsPath, ByRef MyPen As Pen, ByRef MyB As Brush, ByRef o As MOD_PiezometerInstall.PiezometerSeg)

            If MyB IsNot Nothing Then g.FillPath(MyB, grp)
            If MyPen IsNot Nothing Then g.DrawPath(MyPen, grp)

            Dim item As New BoreholeViewItem
            item.ItemType = 8
            item.SubItem.Add(o.TYPE)
            item.MyDetectPath.GRP = New Drawing2D.GraphicsPath
            item.MyDetectPath.GRP.AddPath(grp, True)

            item.Value = o
            Me.Items.Add(item)
        End Sub


        ''' <summary>
        ''' Writes a segment's note at DepthShowNote to the right of the boring and, when
        ''' DepthToPointArrow is set, draws a leader pointing at the segment. On page 1 a note above
        ''' the window is still drawn, pulled to the window top; on later pages it is skipped.
        ''' Example: xC 200 and wDraw 60 put the text at x 275; back fill's arrow x of 38 gives a
        ''' leader from 238 of length 275 − 238 − 5 = 32.
        ''' </summary>
        Public Sub DrawPiezometerNoteWithArrow(ByRef g As Graphics, ByRef s As MOD_PiezometerInstall.PiezometerSeg, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef PageNo As Integer, ByRef wDraw As Integer, ByRef xArrow As Integer, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate)
            If s.Note Is Nothing Then Exit Sub
            If s.DepthShowNote Is Nothing Then Exit Sub

            'draw text
            If PageNo > 1 Then
                If s.DepthShowNote < StartDepth Then Exit Sub
            End If

            ' A note at or below the window end belongs to a later page and is skipped here.
            If s.DepthShowNote >= EndDepth Then Exit Sub

            Dim yTXt As Integer
            Dim xTXt As Integer
            Dim widTxt As Integer
            yTXt = yo + hStart + Math.Max(s.DepthShowNote - StartDepth, 0) * SCLY(t)
            xTXt = xC + wDraw + 15
            widTxt = c.Width - wDraw - 15
            Me.DrawTextRect(g, s.Note, xTXt, widTxt, yTXt, c.MyFont, Brushes.Black, c, s)

            'draw arrow if necessary
            If s.DepthToPointArrow Is Nothing Then Exit Sub
            ' The arrow depth gets the same page rules as the note, except that a depth exactly at
            ' EndDepth is still drawn.
            If s.DepthToPointArrow > EndDepth Then Exit Sub
            If PageNo > 1 Then
                If s.DepthToPointArrow < StartDepth Then Exit Sub
            End If
            Dim yPoint As Integer
            Dim xStartArrue As Integer
            Dim xPoint As Integer
            Dim LineL As Integer
            yPoint = yo + hStart + Math.Max(s.DepthToPointArrow - StartDepth, 0) * SCLY(t)
            xStartArrue = xC + wDraw + 10 '10 px offset
            xPoint = xC + xArrow
            LineL = xTXt - xPoint - 5
            DrawLeaderTo(g, xPoint, yPoint, LineL, 0, 5, 0, "", Pens.Black, c.MyFont)
            ' Joins the point 10 pixels right of the boring at the arrow depth to the note's
            ' top-left corner.
            g.DrawLine(Pens.Black, xStartArrue, yPoint, xTXt, yTXt)
        End Sub
#End Region


#Region "Graph"
        ''' <summary>
        ''' Draws a graph column: one x-axis per axis setting stacked in the column header, a depth
        ''' and value grid for the first axis only, and the axis's points. Only axes of type 2
        ''' gather sample points; an axis of type 4 with sub-type 18 plots Atterberg tests instead.
        ''' The header height is split evenly: a 90-pixel header with 3 axes gives 30 pixels each,
        ''' with the axes drawn 30, 60 and 90 pixels above the data top.
        ''' </summary>
        Public Sub DrawGraphColumn(ByRef b As MOD_BoringClass.Boring, ByRef g As Graphics, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate, ByRef Bindex As Integer, ByRef gb As MOD_GeoTestProject.GeoBaseProject, isLastCol As Boolean, ByRef Xo As Integer, ByRef dSTEP As Double, ByRef PageNo As Integer)
            'this procedure Draws aTEST type on a boring Column
            Dim Height As Integer = -40
            Dim Hnext As Integer = 40
            Dim HColumn As Integer = c.HeaderHeight
            If PageNo > 1 Then
                HColumn = c.HeaderHeight2ndPage
            End If

            Dim numAxis As Integer = c.Axes.Count

            'computes the header Location
            Dim HeightAxis As Integer = CInt(HColumn / Math.Max(numAxis, 1))
            Hnext = HeightAxis
            Height = 0 - HeightAxis
            Dim RoundF As Integer = 1

            Dim myLighGrayPen As New Pen(Color.Gray, 1)
            myLighGrayPen.DashStyle = Drawing2D.DashStyle.Dash
            Dim i As Integer
            Dim wi As Integer = c.Width
            If isLastCol Then
                wi = t.Width + Xo - xC
            End If

            i = -1

            For Each MyAxe As MOD_BoreholeLogTemplate.BoreholeColumnAxisSetting In c.Axes
                i += 1
                Height += Hnext

                Dim lValx As New List(Of Object)
                Select Case MyAxe.Type
                    Case 2 'methis is an analytical
                        RoundF = 0
                    Case 6
                        RoundF = 0
                End Select

                Dim lValY As New List(Of Double)
                Dim lValZ As New List(Of Double)
                Dim Rz As Integer = 1
                Select Case MyAxe.Type
                    Case 2 'sample data

                        GraphAssembleSamplePts(MyAxe.SubType, b, StartDepth, EndDepth, lValZ, lValY, lValx)
                    Case 4 'Soil Strength
                        Dim RoundDigits As Integer = 1
                        Select Case MyAxe.SubType


                        End Select
                    Case 5 'Specific Test Data
                    Case 6 'Test Specific depth multivariable
                End Select
                Dim valMax As Double
                Dim valMin As Double
                ' With data, the limits come from the values; without data, the axis setting's own
                ' ValMax and ValMin are used, so the grid always has a range.
                If lValY.Count > 0 Then
                    GraphValuesReturnLimits(MyAxe.Type, MyAxe.SubType, lValY, valMax, valMin, Rz)
                    Me.DrawGraphXaxesOnHeader(MyAxe, g, c, xC, yo, hStart, valMax, valMin, Height, RoundF, wi)
                Else
                    DrawGraphXaxesOnHeader(MyAxe, g, c, xC, yo, hStart, MyAxe.ValMax, MyAxe.ValMin, Height, RoundF, wi)
                    valMax = MyAxe.ValMax
                    valMin = MyAxe.ValMin

                End If
                ' Only the first axis draws the grid, so a multi-axis column shares one set of
                ' lines scaled to that axis.
                If i = 0 Then
                    Me.DrawGraphColumnGrids(g, MyAxe, xC, yo, hStart, valMax, valMin, wi, StartDepth, EndDepth, myLighGrayPen, dSTEP, t)
                End If


                If lValY.Count > 0 Then
                    DrawGraphPoints(g, c, xC, yo, hStart, StartDepth, EndDepth, t, MyAxe, lValY, lValZ, valMax, valMin, Rz, wi, lValx, MyAxe.Type, MyAxe.SubType)
                End If

                Select Case MyAxe.Type
                    Case 4 ' Soil Strength

                        Select Case MyAxe.SubType
                            Case 18
                                Dim types As New List(Of Integer)
                                types.Add(8)
                                types.Add(7)
                                types.Add(25)
                                ' The Atterberg tests are plotted against the axis setting's own
                                ' limits, not the limits found from data above.
                                Dim ATlist As List(Of MOD_GeotechTest.GeotechTest) = gb.ReturnTestListAtBoringAndDepth(Bindex, StartDepth, EndDepth, types)
                                For Each test As MOD_GeotechTest.GeotechTest In ATlist
                                    Me.DrawAtterbergGraphTestOnColumn(g, test, c, xC, yo, hStart, StartDepth, EndDepth, t, MyAxe, wi)
                                Next
                        End Select
                    Case 2, 3
                    Case 5 'Specific Test Data
                    Case 6 'Test Specific depth multivariable
                End Select

            Next

        End Sub
        ''' <summary>
        ''' Sets the plot range from the data's maximum and minimum. Axis type 2 fixes the minimum
        ''' at 0 and the rounding at 0 digits, and for sub-types 3 to 9 and 21 fixes the maximum at
        ''' 100, for 10 at 5; other sub-types keep the data maximum. Types 4, 5 and 6 keep the data
        ''' range.
        ''' </summary>
        Public Sub GraphValuesReturnLimits(ByRef Type As Integer, ByRef valSubType As Integer, ByRef v As List(Of Double), ByRef valMax As Double, ByRef valMin As Double, ByRef iRound As Integer)
            valMax = List_FindMAX(v)
            valMin = List_FindMIN(v)
            Select Case Type
                Case 2 'mthis is an analytical
                    valMin = 0
                    iRound = 0
                    Select Case valSubType
                        Case 3, 4, 5, 6
                            valMax = 100
                        Case 10
                            valMax = 5
                        Case 9, 8, 7
                            valMax = 100
                        Case 21
                            valMax = 100
                    End Select
                Case 4
                Case 5, 6
            End Select


        End Sub
        ''' <summary>
        ''' Collects one point per sample, plotted at its mid-depth: a sample from 10 to 11.5 sits
        ''' at 10.75, and only mid-depths inside the window, ends included, are kept. The three
        ''' output lists grow together, so index i in each refers to the same sample. Sub-types
        ''' without a case leave the value at −1 and add nothing.
        ''' </summary>
        Public Sub GraphAssembleSamplePts(ByRef valSubType As Integer, ByRef b As MOD_BoringClass.Boring, ByRef startDepth As Double, ByRef endDepth As Double, ByRef z As List(Of Double), ByRef val As List(Of Double), ByRef itms As List(Of Object))

            Dim pz As Double
            Dim pval As Double
            For Each s As MOD_BoreholeSample.BoreHoleSample In b.Samples

                pz = 1 / 2 * (s.StartDepth + s.EndDepth)
                If pz >= startDepth And pz <= endDepth Then

                    pval = -1
                    Select Case valSubType
                        Case 3
                            If s.NSPT = -1 Then Continue For
                            pval = s.NSPT
                        Case 4
                            If s.N1 = -1 Then Continue For
                            pval = s.N1
                        Case 5
                            If s.N2 = -1 Then Continue For
                            pval = s.N2
                        Case 6
                            If s.N3 = -1 Then Continue For
                            pval = s.N3
                        Case 10
                            If s.FI = -1 Then Continue For
                            pval = s.FI
                        Case 9
                            If s.RQD < 0 Then Continue For
                            pval = s.RQD
                        Case 8
                            If s.SCR < 0 Then Continue For
                            pval = s.SCR
                        Case 7
                            If s.TCR < 0 Then Continue For
                            pval = s.TCR
                        Case Else
                    End Select

                    If pval >= 0 Then
                        z.Add(pz)
                        val.Add(pval)
                        itms.Add(s)

                    End If
                End If
            Next

        End Sub
        ''' <summary>
        ''' Plots each value at its depth, clamped to the value range, with x = xC + value ×
        ''' ColWidth / (valMax − valMin): a 150-pixel column, range 0 to 100 and value 40 give xC +
        ''' 60. Each marker becomes a hit item carrying the source sample, so the z, v and itms
        ''' lists must have matching order and length.
        ''' </summary>
        Public Sub DrawGraphPoints(ByRef g As Graphics, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate, ByRef ax As MOD_BoreholeLogTemplate.BoreholeColumnAxisSetting, ByRef v As List(Of Double), ByRef z As List(Of Double), ByRef valMax As Double, ByRef valMin As Double, ByRef iRound As Integer, ByRef ColWidth As Integer, ByRef itms As List(Of Object), ItmType As Integer, subTyp As Integer)
            'Assemble The Values
            Dim yDraw As Integer
            Dim xDraw As Integer
            Dim factor As Double = ColWidth / (valMax - valMin)
            Dim i As Integer = -1

            For Each d As Double In z
                i += 1
                yDraw = yo + hStart + (d - StartDepth) * SCLY(t)
                Dim X As Double = v(i)
                X = Math.Max(X, valMin)
                X = Math.Min(X, valMax)
                xDraw = xC + X * factor
                Dim grp As New Drawing2D.GraphicsPath
                Me.DrawSimpleMarkGR(g, xDraw, yDraw, ax.MarkerStyle, ax.UseBackColor, ax.MarkerSize, ax.BackColor, ax.FrontColor, grp)

                Dim item As New BoreholeViewItem
                item.ItemType = ItmType
                item.SubItem.Add(subTyp)
                item.MyDetectPath.GRP.AddPath(grp, False)
                item.Value = itms(i)
                Me.Items.Add(item)
                'DrawingVal
                If ax.ShowValue Then
                    Dim r As New RectangleF

                    ' The label box is 12 pixels tall starting 10 pixels above the point and 15
                    ' pixels left of it, at least half the column wide, then pushed left to stay
                    ' inside the column: column 200 to 350 and point 340 give a box 75 wide that
                    ' starts at 275.
                    r.Y = yDraw - 10
                    r.X = Math.Max(xDraw - 15, xC)
                    r.Height = 12
                    r.Width = Math.Max(((xC + c.Width) - xDraw), 0.5 * c.Width)
                    r.X = Math.Min(r.X, (xC + c.Width) - r.Width)
                    g.DrawString(Math.Round(v(i), iRound), ax.ValueFont, Brushes.Black, r)
                End If

            Next
        End Sub

        ''' <summary>
        ''' Plots one Atterberg test, types 6, 0 and 1 only, at its depth when inside the window:
        ''' the values read with codes 8 and 13 as black vertical bars joined by a line, and the
        ''' code 25 value with the axis's own marker. Values are clamped to the axis setting's
        ''' range, and each mark gets its own hit item whose sub-item holds its value code.
        ''' </summary>
        Public Sub DrawAtterbergGraphTestOnColumn(ByRef g As Graphics, ByRef s As MOD_GeotechTest.GeotechTest, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef StartDepth As Double, ByRef EndDepth As Double, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate, ByRef ax As MOD_BoreholeLogTemplate.BoreholeColumnAxisSetting, ByRef ColWidth As Integer)
            If s.Position.Depth < StartDepth Then Exit Sub
            If s.Position.Depth > EndDepth Then Exit Sub
            'We will draw three values, such as MU, LL, PL and IP


            Dim factor As Double = ColWidth / (ax.ValMax - ax.ValMin)

            If s.TestType = 6 Or s.TestType = 0 Or s.TestType = 1 Then
                Dim yDraw As Integer = yo + hStart + (s.Position.Depth - StartDepth) * SCLY(t)
                Dim PL As Double
                Dim ML As Double
                Dim LL As Double
                Dim Ip As Double
                PL = s.GetValByType(13)
                ML = s.GetValByType(7)
                LL = s.GetValByType(8)
                Ip = s.GetValByType(25)

                PL = Math.Round(PL, 1)
                ML = Math.Round(ML, 1)
                LL = Math.Round(LL, 1)


                Dim xDrawPL As Integer = -1
                Dim xdrawLl As Integer = -1
                Dim HasLL As Boolean
                Dim HasPL As Boolean
                If LL >= 0 Then
                    Dim grp As New Drawing2D.GraphicsPath
                    Dim val As Double = LL

                    val = Math.Max(val, ax.ValMin)
                    val = Math.Min(val, ax.ValMax)
                    Dim xDrawO As Integer = xC + val * factor
                    Me.DrawSimpleMarkGR(g, xDrawO, yDraw, 10, False, 10, Color.Black, Color.Black, grp)
                    Dim item As New BoreholeViewItem
                    item.ItemType = 4
                    item.SubItem.Add(8) 'LL
                    item.MyDetectPath.GRP.AddPath(grp, False)
                    item.Value = s
                    Me.Items.Add(item)
                    xdrawLl = xDrawO
                    HasLL = True
                End If

                If PL >= 0 Then
                    Dim grp As New Drawing2D.GraphicsPath
                    Dim val As Double = PL

                    val = Math.Max(val, ax.ValMin)
                    val = Math.Min(val, ax.ValMax)
                    Dim xDrawO As Integer = xC + val * factor
                    Me.DrawSimpleMarkGR(g, xDrawO, yDraw, 10, False, 10, Color.Black, Color.Black, grp)
                    xDrawPL = xDrawO
                    HasPL = True
                    Dim item As New BoreholeViewItem
                    item.ItemType = 4
                    item.SubItem.Add(13) 'PL
                    item.MyDetectPath.GRP.AddPath(grp, False)
                    item.Value = s
                    Me.Items.Add(item)
                End If

                'draw Line Betwween PL AND lL

                If HasPL And HasLL Then
                    g.DrawLine(Pens.Black, xDrawPL, yDraw, xdrawLl, yDraw)
                End If
                'Draw IP
                If Ip >= 0 Then
                    Dim grp As New Drawing2D.GraphicsPath
                    Dim val As Double = Ip

                    val = Math.Max(val, ax.ValMin)
                    val = Math.Min(val, ax.ValMax)
                    Dim xDrawO As Integer = xC + val * factor
                    DrawSimpleMarkGR(g, xDrawO, yDraw, ax.MarkerStyle, ax.UseBackColor, ax.MarkerSize, ax.BackColor, ax.FrontColor, grp)

                    Dim item As New BoreholeViewItem
                    item.ItemType = 4
                    item.SubItem.Add(25) 'IP
                    item.MyDetectPath.GRP.AddPath(grp, False)
                    item.Value = s
                    Me.Items.Add(item)
                End If
            End If


        End Sub
        'We will assume that x we wll always draw from zero to +1
        Public Sub DrawGraphXaxesOnHeader(ByRef ax As MOD_BoreholeLogTemplate.BoreholeColumnAxisSetting, ByRef g As Graphics, ByRef c As MOD_BoreholeLogTemplate.BoreholeColumn, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef valMax As Double, ByRef valMin As Double, ByVal offsetFromColumnHeaderBase As Integer, ByRef iRound As Integer, ByRef ColWidth As Integer)
            ' we will have to depend on ColWidth

            Dim SCLX As Double
            ' Pixels per value unit across the column, passed to the axis drawer as its x scale.
            SCLX = ColWidth / (valMax - valMin)


            Dim s As New GraphSetting
            s.ScaleX = SCLX
            s.XaxisPen = Pens.Black
            s.Xmax = valMax
            s.Xmin = valMin
            s.MajorGridX = ax.MajorStep
            s.MinorGridX = ax.MinorStep
            s.UseMajorGridX = True
            s.UseMajorTickX = True
            s.TickSizeX = 5
            s.Xtitle = ax.HeaderTitle

            ' The axis baseline sits offsetFromColumnHeaderBase pixels above the data top, so each
            ' axis occupies its own strip of the header.
            Dim Ys As Double = yo + hStart - offsetFromColumnHeaderBase

            DrawXAxis(g, xC, Ys, s, ax.HeaderFont, ax.ValueFont, iRound, True)
            ' A sample of the axis's marker is drawn 10 pixels right of the column edge and 20
            ' pixels above the baseline.
            MOD_ValuePick.DrawSimpleMarkGR(g, xC + 10, Ys - 20, ax.MarkerStyle, ax.UseBackColor, ax.MarkerSize, ax.BackColor, ax.FrontColor)
        End Sub
        ''' <summary>
        ''' Draws dashed grid lines across the data area: horizontal lines every STEPZ depth units
        ''' and vertical lines at value steps, both excluding the window edges. StartDepth and
        ''' EndDepth are taken as Integer, so fractional window bounds are rounded. STEPZ must be
        ''' above zero, otherwise the first loop never ends.
        ''' </summary>
        Public Sub DrawGraphColumnGrids(ByRef g As Graphics, ByRef ax As MOD_BoreholeLogTemplate.BoreholeColumnAxisSetting, ByRef xC As Integer, ByRef yo As Integer, ByRef hStart As Integer, ByRef valMax As Double, ByRef valMin As Double, ByRef colWidth As Integer, ByRef StartDepth As Integer, ByRef EndDepth As Integer, ByRef MyPen As Pen, ByRef STEPZ As Double, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate)

            Dim SCLY As Double
            Dim SCLX As Double
            SCLY = Me.SCLY(t)
            Dim x1 As Integer = xC + 1
            Dim x2 As Integer = xC + colWidth
            Dim ysTR As Integer = yo + hStart
            Dim d As Double = StartDepth + STEPZ
            Dim y As Integer
            Do Until d >= EndDepth
                y = CInt(ysTR + (d - StartDepth) * SCLY)
                g.DrawLine(MyPen, x1, y, x2, y)
                d += STEPZ
            Loop
            Dim iw As Integer = g.MeasureString(CStr(valMin), ax.ValueFont).Width
            Dim iW2 As Integer = g.MeasureString(CStr(valMax), ax.ValueFont).Width
            Dim Wvaltext As Double = Math.Max(iw, iW2)
            SCLX = colWidth / (valMax - valMin)

            ' The value step is doubled, up to three times, until the wider of the minimum and
            ' maximum labels fits in one gap: MajorStep 10 at 1.5 pixels per unit gives a 15-pixel
            ' gap, and a 30-pixel label needs one doubling to a step of 20.
            Dim Gap As Integer = Math.Abs(ax.MajorStep * SCLX)
            Dim LoopCount As Integer = 0
            Dim StepM As Double = ax.MajorStep
            Do Until Wvaltext <= Gap
                Gap *= 2
                StepM *= 2
                LoopCount += 1
                If LoopCount = 3 Then Exit Do
            Loop


            Dim val As Double
            ' A zero step draws no vertical lines instead of looping forever.
            If StepM = 0 Then Exit Sub
            val = valMin + StepM
            Dim xDraw As Integer
            y = CInt(ysTR + (EndDepth - StartDepth) * SCLY)

            Do Until val >= valMax
                xDraw = xC + (val - valMin) * SCLX
                g.DrawLine(MyPen, xDraw, ysTR, xDraw, y)
                val += StepM
            Loop

        End Sub
        ''' <summary>
        ''' Draws a marker of size S centred on Xo, Yo and adds its outline to grp so the caller can
        ''' use it as a hit region. Code 0 or any code without a case draws nothing and leaves grp
        ''' without a shape.
        ''' </summary>
        Public Sub DrawSimpleMarkGR(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MarkType As Integer, ByRef usebackcolor As Boolean, ByRef S As Integer, ByRef BackCol As Color, ByRef FrColor As Color, ByRef grp As Drawing2D.GraphicsPath)
            'create pens
            Dim X1, Y1, x2, y2 As Integer
            Dim psy1 As New System.Drawing.Pen(FrColor)
            Dim myBrush As New SolidBrush(Color.Empty)
            myBrush.Color = BackCol
            psy1.Width = 1 'set up line
            psy1.DashStyle = Drawing2D.DashStyle.Solid
            Dim rectg As Rectangle
            Dim Rad As Integer
            Select Case MarkType
                Case 1 '+
                    X1 = (Xo - S / 2)
                    Y1 = (Yo - S / 2)
                    ' The square fill behind the cross is drawn only when the back colour is in
                    ' use, and before the lines so they stay visible.
                    If usebackcolor Then
                        g.FillRectangle(myBrush, X1, Y1, S, S)
                    End If
                    x2 = (Xo + S / 2)
                    y2 = (Yo + S / 2)



                    g.DrawLine(psy1, Xo, Y1, Xo, y2)
                    g.DrawLine(psy1, X1, Yo, x2, Yo)
                    grp.AddLine(Xo, Y1, Xo, y2)
                    grp.AddLine(X1, Yo, x2, Yo)
                Case 2 'x`
                    X1 = (Xo - S / 2)
                    Y1 = (Yo - S / 2)
                    x2 = (Xo + S / 2)
                    y2 = (Yo + S / 2)


                    If usebackcolor Then
                        g.FillRectangle(myBrush, X1, Y1, S, S)
                    End If
                    g.DrawLine(psy1, X1, Y1, x2, y2)
                    g.DrawLine(psy1, X1, y2, x2, Y1)
                    grp.AddLine(X1, Y1, x2, y2)
                    grp.AddLine(X1, y2, x2, Y1)
                Case 3 'Ractangle
                    X1 = CInt(Xo - S / 2)
                    Y1 = CInt(Yo - S / 2)
                    If usebackcolor Then
                        g.FillRectangle(myBrush, X1, Y1, S, S)
                    End If
                    g.DrawRectangle(psy1, X1, Y1, S, S)
                    rectg = New Rectangle(X1, Y1, S, S)
                    grp.AddRectangle(rectg)
                Case 4 'Circle
                    X1 = CInt(Xo - S / 2)
                    Y1 = CInt(Yo - S / 2)
                    If usebackcolor Then
                        g.FillEllipse(myBrush, X1, Y1, S, S)
                    End If
                    g.DrawEllipse(psy1, X1, Y1, S, S)
                    grp.AddEllipse(X1, Y1, S, S)
                Case 5 'Circle with cross
                    ' Draws a triangle with its apex at the top centre and its base along the
                    ' bottom of the S-sized box, built in a separate path so it can be filled and
                    ' outlined as one shape.
                    Dim Grpath As New Drawing2D.GraphicsPath

                    X1 = Xo
                    Y1 = CInt(Yo - S / 2)
                    x2 = CInt(Xo - S / 2)
                    y2 = CInt(Yo + S / 2)
                    Try
                        Grpath.AddLine(X1, Y1, x2, y2)
                        Dim x3 As Integer = Xo + S / 2
                        Dim y3 As Integer = Yo + S / 2
                        Grpath.AddLine(X1, Y1, x3, y3)
                        Grpath.AddLine(x2, y2, x3, y3)
                        If usebackcolor Then
                            g.FillPath(myBrush, Grpath)
                        End If
                        g.DrawPath(psy1, Grpath)
                        grp.AddPath(Grpath, False)
                    Catch ex As Exception
                        ex.ToString()
                    End Try

                Case 6 'plus circle, circular hatched
                    X1 = Xo
                    Y1 = Yo
                    ' Size 10 gives a radius of 5 and arms of Max(6.25, 6), stored as 6, so the
                    ' cross reaches 1 pixel past the circle; the quadrants from 0° and 180° use
                    ' the front colour and the other two the back colour.
                    Rad = CInt(S / 2)
                    Dim RadCross As Integer = Rad
                    Dim myBlackBrush As New SolidBrush(FrColor)
                    Dim whiteBrush As New SolidBrush(BackCol)
                    Dim LonLine As Integer = Math.Max(Rad * 1.25, Rad + 1)
                    Rad *= 2
                    Dim XTL As Integer
                    Dim YTL As Integer
                    XTL = CInt(X1 - RadCross)
                    YTL = CInt(Y1 - RadCross)

                    g.FillPie(myBlackBrush, XTL, YTL, Rad, Rad, 0, 90)
                    g.FillPie(whiteBrush, XTL, YTL, Rad, Rad, 90, 90)
                    g.FillPie(myBlackBrush, XTL, YTL, Rad, Rad, 180, 90)
                    g.FillPie(whiteBrush, XTL, YTL, Rad, Rad, 270, 90)
                    'x
                    g.DrawLine(psy1, X1 - LonLine, Y1, X1 + LonLine, Y1)
                    g.DrawLine(psy1, X1, Y1 - LonLine, X1, Y1 + LonLine)
                    g.DrawEllipse(psy1, X1 - RadCross, Y1 - RadCross, Rad, Rad)
                    grp.AddEllipse(CInt(X1 - RadCross), CInt(Y1 - RadCross), S, S)

                Case 7 'plus circle

                    X1 = Xo
                    Y1 = Yo
                    Rad = CInt(S / 2)
                    Dim RadCross As Integer = Rad
                    Dim LonLine As Integer = Math.Max(Rad * 1.25, Rad + 1)

                    Rad *= 2
                    Dim XTL As Integer
                    Dim YTL As Integer
                    XTL = CInt(X1 - RadCross)
                    YTL = CInt(Y1 - RadCross)

                    'x
                    g.DrawLine(psy1, X1 - LonLine, Y1, X1 + LonLine, Y1)
                    g.DrawLine(psy1, X1, Y1 - LonLine, X1, Y1 + LonLine)
                    g.DrawEllipse(psy1, X1 - RadCross, Y1 - RadCross, Rad, Rad)
                    grp.AddEllipse(CInt(X1 - RadCross), CInt(Y1 - RadCross), S, S)

                Case 8
                    X1 = Xo
                    Y1 = Yo
                    Rad = CInt(S / 2)
                    Dim Radcross As Integer = S / 2
                    Dim LonLine As Integer = Math.Max(Rad * 1.25, Rad + 1)
                    ' The arm length is scaled by 0.707 so the diagonal arms end about as far out
                    ' as the straight arms of the other circle markers: 6 becomes 4 for size 10.
                    LonLine = LonLine * 0.707
                    Dim XTL As Integer
                    Dim YTL As Integer

                    Rad *= 2
                    XTL = CInt(X1 - Radcross)
                    YTL = CInt(Y1 - Radcross)
                    g.DrawLine(psy1, X1 - LonLine, Y1 - LonLine, X1 + LonLine, Y1 + LonLine)
                    g.DrawLine(psy1, X1 + LonLine, Y1 - LonLine, X1 - LonLine, Y1 + LonLine)
                    g.DrawEllipse(psy1, X1 - Radcross, Y1 - Radcross, Rad, Rad)
                    grp.AddEllipse(CInt(X1 - Radcross), CInt(Y1 - Radcross), S, S)
                Case 9 'Diagonal Hatched circle
                    Dim myBlackBrush As New SolidBrush(FrColor)
                    Dim whiteBrush As New SolidBrush(BackCol)
                    X1 = Xo
                    Y1 = Yo
                    Rad = CInt(S / 2)
                    Dim RadCross As Integer = Rad
                    Dim LonLine As Integer = Math.Max(Rad * 1.25, Rad + 1)
                    LonLine = LonLine * 0.707
                    Rad *= 2
                    Dim XTL As Integer
                    Dim YTL As Integer
                    XTL = CInt(X1 - RadCross)
                    YTL = CInt(Y1 - RadCross)

                    ' Same quadrant fill as the plus-circle but turned 45 degrees to line up with
                    ' the diagonal cross.
                    g.FillPie(myBlackBrush, XTL, YTL, Rad, Rad, 45, 90)
                    g.FillPie(whiteBrush, XTL, YTL, Rad, Rad, 135, 90)
                    g.FillPie(myBlackBrush, XTL, YTL, Rad, Rad, 225, 90)
                    g.FillPie(whiteBrush, XTL, YTL, Rad, Rad, 315, 90)
                    'x
                    g.DrawLine(psy1, X1 - LonLine, Y1 - LonLine, X1 + LonLine, Y1 + LonLine)
                    g.DrawLine(psy1, X1 + LonLine, Y1 - LonLine, X1 - LonLine, Y1 + LonLine)
                    g.DrawEllipse(psy1, X1 - RadCross, Y1 - RadCross, Rad, Rad)
                    grp.AddEllipse(CInt(X1 - RadCross), CInt(Y1 - RadCross), S, S)

                Case 10 '|

                    X1 = Xo
                    Y1 = CInt(Yo - S / 2)
                    x2 = Xo
                    y2 = CInt(Yo + S / 2)

                    g.DrawLine(psy1, Xo, Y1, Xo, y2)
                    Dim rectgl As New Rectangle
                    ' The hit region is a 3-pixel-wide rectangle around the line, since a bare
                    ' line has no area to click.
                    rectgl.X = Xo - 1
                    rectgl.Width = 3
                    rectgl.Y = Y1
                    rectgl.Height = S

                    grp.AddRectangle(rectgl)
            End Select
            grp.CloseFigure()

        End Sub
        ''' <summary>
        ''' Entries 0 to 9 name marker codes 0 to 9 of DrawSimpleMarkGR, where 0 draws nothing.
        ''' Code 10 has no entry.
        ''' </summary>
        Public Shared Function SimpleMarkListDescriptions() As List(Of String)
            Dim ls As New List(Of String)
            ls.Add("No mark")
            ls.Add("+ mark")
            ls.Add("x mark")
            ls.Add("Rectangle")
            ls.Add("Circle")
            ls.Add("Triangle")
            ls.Add("Circle with cross fill")
            ls.Add("Circle with cross, no fill")
            ls.Add("Circle with x, no fill")
            ls.Add("Circle with x and fill")
            Return ls
        End Function


#End Region
#Region "Footers"
        ''' <summary>
        ''' Prints the project file name beside the page in 8-point Arial: location 0 rotates it 270
        ''' degrees just left of the border starting at the page bottom, location 1 writes it flat
        ''' just below the page with a 25-character limit. With no project file name nothing is
        ''' drawn; other locations leave x and y at 0.
        ''' </summary>
        Public Sub DrawSideNote(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef t As MOD_BoreholeLogTemplate.BoreholeLogTemplate)
            Dim MyPRoj As String = MOD_DesignSection.MyProjectFilename
            If MyPRoj = "" Then Exit Sub
            Dim maxCount As Integer = 35
            Dim X As Integer
            Dim Y As Integer
            Dim ang As Integer
            Dim F As New Font("Arial", 8)
            Select Case t.FileInfoLocation
                Case 0 'left
                    X = CInt(Xo - 2 - g.MeasureString(MyPRoj, F).Height)
                    Y = Yo + t.Height
                    ang = 270
                Case 1
                    X = Xo
                    Y = Yo + t.Height + 2
                    maxCount = 25
            End Select
            Dim newStrig As String
            newStrig = MyPRoj
            ' Long names keep the first 10 characters, then "...", then a tail. For example, 50
            ' characters with maxCount 35 give endIndex 28, so characters 28 to 49
            ' follow the ellipsis, 35 characters in all.
            If MyPRoj.Length > maxCount Then
                Dim startIndex As Integer = MyPRoj.Length - maxCount
                Dim offsetToPoint As Integer = 10
                Dim endIndex As Integer = startIndex + 3 + offsetToPoint
                newStrig = MyPRoj.Substring(0, offsetToPoint) & "..." & MyPRoj.Substring(endIndex)
            End If


            RotateString(g, newStrig, ang, X, Y, F)
        End Sub
        ''' <summary>
        ''' Draws each note with its frame hidden under a white outline instead of a black one.
        ''' </summary>
        Public Sub DrawFootNotes(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef PageNo As Integer, ByRef txl As List(Of MOD_AdaptableNote.AdaptableNote), ByRef SCLX As Double, ByRef SCLY As Double, RescaleText As Boolean)

            For Each t As MOD_AdaptableNote.AdaptableNote In txl
                Me.DrawFootNote(g, Xo, Yo, PageNo, t, False, Pens.Black, SCLX, SCLY, RescaleText)
            Next


        End Sub
        ''' <summary>
        ''' Draws a rich-text note at its stored position scaled by SCLX and SCLY, records its box
        ''' as a hit item of type 10, and renders a copy of the note's text box into a bitmap that
        ''' is then drawn on g. A scaled box with zero width or height makes the Bitmap constructor
        ''' throw.
        ''' </summary>
        Public Sub DrawFootNote(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef PageNo As Integer, ByRef tx As MOD_AdaptableNote.AdaptableNote, OptShowRect As Boolean, MyPen As Pen, ByRef SCLX As Double, ByRef SCLY As Double, ByRef RescaleText As Boolean)
            Dim Rectang As New Rectangle
            tx.text.BorderStyle = BorderStyle.None
            Rectang.X = Xo + tx.text.Left * SCLX
            Rectang.Y = Yo + tx.text.Top * SCLY
            Rectang.Width = tx.text.Width * SCLX
            Rectang.Height = tx.text.Height * SCLY
            'Add To detection Path
            Dim item As New BoreholeViewItem
            item.ItemType = 10
            item.MyDetectPath.GRP.AddRectangle(Rectang)
            item.Value = tx
            Me.Items.Add(item)
            tx.text.BorderStyle = BorderStyle.None
            tx.text.Update()
            Dim bt As New Bitmap(Rectang.Width, Rectang.Height)
            tx.text.ForeColor = Color.Black
            Dim rect2 As New Rectangle
            Dim t2 As New RichTextBox
            t2.Rtf = tx.text.Rtf
            t2.Width = tx.text.Width * SCLX
            t2.Height = tx.text.Height * SCLY
            ' Rescaling uses the smaller of the two scales: a 10-point font with SCLX 0.8 and SCLY
            ' 0.9 becomes 8 point. When SCLY is exactly 1 the original font is kept whatever SCLX
            ' is.
            If RescaleText And SCLY <> 1 Then
                Dim SclMin As Double = Math.Min(SCLX, SCLY)
                Dim newSize As Single = tx.text.Font.Size * SclMin
                t2.Font = New Font(tx.text.Font.FontFamily, newSize, tx.text.Font.Style)
            Else
                t2.Font = tx.text.Font
            End If

            t2.ForeColor = tx.text.ForeColor
            ' Setting Text after Rtf replaces the content with the plain text, so the copy shows
            ' it in the single font set just above.
            t2.Text = tx.text.Text
            Dim g2 As Graphics
            g2 = Graphics.FromImage(bt)
            rect2.Width = Rectang.Width
            rect2.Height = Rectang.Height
            rect2.X = 0
            rect2.Y = 0
            t2.Visible = True
            t2.Enabled = True
            t2.BorderStyle = BorderStyle.None
            t2.Update()
            ' DrawToBitmap renders the copy off screen, so the note prints without depending on
            ' any visible control.
            t2.DrawToBitmap(bt, rect2)
            Dim ppt As New PointF
            ppt.X = Rectang.Left
            ppt.Y = Rectang.Top
            g.DrawImage(bt, ppt)
            ' The bitmap, its graphics and the temporary text box are all disposed after the image
            ' is drawn.
            g2.Dispose()
            bt.Dispose()
            t2.Dispose()
            If OptShowRect = True Then
                g.DrawRectangle(MyPen, Rectang)
            Else
                ' Without a visible frame the box edge is still drawn, in white.
                g.DrawRectangle(Pens.White, Rectang)
            End If

        End Sub


        ''' <summary>
        ''' Copies the on-screen pixels of a rich text box into a bitmap with a raw GDI block
        ''' transfer of the box's width and height.
        ''' </summary>
        Private Sub RichTextBoxDrawToBitmap(ByVal richTextBox As RichTextBox, ByVal image As Bitmap, ByVal targetRectangle As Rectangle)
            Dim g As Graphics = richTextBox.CreateGraphics()
            Dim imgG As Graphics = Graphics.FromImage(image)
            Dim dc As IntPtr = g.GetHdc()

            BitBlt(imgG.GetHdc(), 0, 0, richTextBox.Width, richTextBox.Height, dc, 0, 0, &HCC0020UI) '0x00CC0020 SRCCOPY 

            ' Each GetHdc must be released before its Graphics is used again or disposed, so both
            ' releases come before the disposals.
            g.ReleaseHdc()
            imgG.ReleaseHdc()
            g.Dispose()
            imgG.Dispose()
        End Sub
        ''' <summary>
        ''' Native BitBlt from gdi32; it returns False on failure and sets the last Win32 error.
        ''' </summary>
        <DllImport("gdi32.dll", EntryPoint:="BitBlt", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True)>
        Private Shared Function BitBlt(hdc As IntPtr, nXDest As Integer, nYDest As Integer, nWidth As Integer, nHeight As Integer, hdcSrc As IntPtr, nXSrc As Integer, nYSrc As Integer, dwRop As UInt32) As Boolean
        End Function
#End Region


    End Class

    ''' <summary>
    ''' One clickable element drawn on the log: ItemType is the column type or a fixed code such as
    ''' 8 for piezometer segments, 10 for foot notes and 4 for Atterberg marks, SubItem holds
    ''' sub-type or value codes, MyDetectPath holds the hit region and Value the object the element
    ''' was drawn from.
    ''' </summary>
    Public Class BoreholeViewItem
        Public ItemType As Integer
        Public SubItem As List(Of Integer)
        Public ColumnIndex As Integer
        Public MyDetectPath As MOD_NewDrawingFunctions.DetectionPath
        Public Value As Object
        ''' <summary>
        ''' Creates the sub-item list and detection path up front, since the drawers add to both
        ''' right after creating an item.
        ''' </summary>
        Public Sub New()
            Me.SubItem = New List(Of Integer)
            Me.MyDetectPath = New MOD_NewDrawingFunctions.DetectionPath
        End Sub
        Public Sub Generate()

        End Sub
        Public Sub Draw()

        End Sub
    End Class
End Module
