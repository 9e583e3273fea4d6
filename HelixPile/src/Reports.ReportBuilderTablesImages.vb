' Places tables and images on a DevExpress report at a running vertical position kept by the
' builder. A table is built by Utils.createTable, may get a title row and a fixed-size wrapping
' panel, and is put in the header band of its own XtraReport. That report is hosted in an
' XRSubreport placed at the current position. Images go in directly as picture boxes. Both kinds
' pass through addControl and then advance the position, and widths are capped to the printable
' width from pageWidth.
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Partial Module Reports

    Partial Public Class XtraReportBuilder

        Public Function addTable(left As Integer, ByRef title As String, ByRef columnWidths() As Integer, ByRef data As String(,), borders As BorderSide,
                                 font As Font, ByRef foreColor As Color,
                                 ByRef backColor1 As Color, ByRef backColor2 As Color, headerRows As Integer, ByRef headerColor As Color,
                                 keepTogether As Boolean) As XRTable

            Dim wt As Integer = 0, i As Integer

            ' Sum the column widths. If they exceed the page, every column is scaled by the same
            ' factor, which changes the caller's array.
            For i = 0 To columnWidths.GetUpperBound(0)
                wt += columnWidths(i)
            Next

            ' Example: widths 300 and 500 (total 800) on a 600 page give scale 0.75, so 225 and
            ' 375. Math.Floor can leave the total slightly under the page width.
            If wt > pageWidth() Then
                Dim scale As Single = (pageWidth()) / wt
                For i = 0 To columnWidths.GetUpperBound(0)
                    columnWidths(i) = Math.Floor(columnWidths(i) * scale)
                Next
            End If

            Dim rep As New XtraReport()
            Dim band As New ReportHeaderBand()
            band.Height = 0

            ' The first argument is the extent of data's second dimension. Row height is 1.2 times
            ' the font height, using defaultFont when no font is given.
            Dim tbl As XRTable = Utils.createTable(data.GetUpperBound(1) - data.GetLowerBound(1) + 1, CType(CType(IIf(font Is Nothing, defaultFont, font), Font).Height * 1.2, Integer),
                                           columnWidths, data, borders, CType(IIf(font Is Nothing, defaultFont, font), Font), foreColor, backColor1, backColor2,
                                           headerRows, headerColor)

            tbl.CanGrow = False
            tbl.CanShrink = True
            tbl.Left = 0
            tbl.Top = 0

            ' The title row is a 16-wide gutter cell plus the title cell, both with a bottom
            ' border. It goes in at index 0, and the table grows by the row's 16 height so its
            ' bounds include it.
            If title IsNot Nothing Then
                Dim gutter As XRTableCell = New XRTableCell()
                gutter.Width = 16
                gutter.Borders = BorderSide.Bottom

                Dim cell As XRTableCell = New XRTableCell()
                cell.Text = title
                cell.Font = SubReport.TABLE_TITLE_FONT
                cell.Left = 16
                cell.Width = tbl.Width - 16
                cell.Borders = BorderSide.Bottom

                Dim row As New XRTableRow()
                row.Width = tbl.Width
                row.Height = 16

                row.Cells.Add(gutter)
                row.Cells.Add(cell)

                ' BeginInit and EndInit bracket the row insertion.
                tbl.BeginInit()
                tbl.Rows.Insert(0, row)
                tbl.Height = tbl.Height + row.Height
                tbl.EndInit()
            End If

            ' The panel is 5 taller than the table and can neither grow nor shrink.
            If keepTogether Then
                Dim pnl As XRPanel = New XRPanel()
                pnl.Height = tbl.Height + 5
                pnl.Width = tbl.Width
                pnl.CanGrow = False
                pnl.CanShrink = False
                pnl.Controls.Add(tbl)
                band.Controls.Add(pnl)
            Else
                band.Controls.Add(tbl)
            End If

            rep.Bands.Add(band)

            Dim ctrl As XRSubreport = New XRSubreport()
            ' The subreport sits at the current position but advances the position by only 1, not
            ' by the table's height.
            ctrl.Height = 0
            ctrl.Top = position
            ctrl.Left = left
            ctrl.ReportSource = rep
            addControl(ctrl)

            advance(1)

            Return tbl

        End Function

        Public Function addImage(left As Integer, ByRef bmp As Bitmap) As XRPictureBox
            If bmp Is Nothing Then Return Nothing
            Return addImage(left, bmp, bmp.Width, bmp.Height, ImageSizeMode.AutoSize)
        End Function

        Public Function addImage(left As Integer, ByRef bmp As Bitmap, width As Integer, height As Integer, sizeMode As ImageSizeMode) As XRPictureBox

            If bmp Is Nothing Then Return Nothing

            Dim pb As XRPictureBox = New XRPictureBox()
            pb.Image = bmp
            pb.Top = position
            pb.Left = left
            pb.Height = height
            pb.Width = width
            pb.Sizing = sizeMode

            ' An image wider than the page is narrowed to the page and zoomed. Its height keeps
            ' the ratio of the requested size: 800x400 on a 600 page becomes 600x300.
            If pb.Width > pageWidth() Then
                pb.Width = pageWidth()
                pb.Height = ((pageWidth() / width) * height)
                pb.Sizing = ImageSizeMode.ZoomImage
            End If

            addControl(pb)
            advance(pb.Height)

            Return pb

        End Function

        Private Sub addControl(ByRef c As XRControl)

            ' Subreports always go on the main band. Other controls go into the open keepTogether
            ' panel, with Top made relative to the panel.
            If keepTogether Is Nothing Or TypeOf c Is XRSubreport Then
                band.Controls.Add(c)
            Else
                c.Top = c.Top - keepTogether.Top
                keepTogether.Controls.Add(c)
            End If

        End Sub

        Public Function pageWidth() As Integer
            ' Printable width is the page width less both margins, minus one more unit.
            Return report.PageWidth - report.Margins.Left - report.Margins.Right - 1
        End Function

        Public Function pageHeight() As Integer
            Return report.PageHeight - report.Margins.Top - report.Margins.Bottom - 1
        End Function

        ''' <summary>
        ''' Measures rendered height recursively. For a subreport it uses the controls of its
        ''' source's report header band, and for a panel its children, taking the largest Top plus
        ''' height. Children at Top 0 height 20 and Top 30 height 10 give 40.
        ''' </summary>
        Private Shared Function calcHeight(ByRef ctrl As XRControl) As Integer

            If ctrl Is Nothing Then Return 0

            If TypeOf ctrl Is XRSubreport Then

                Dim band As ReportHeaderBand = CType(CType(ctrl, XRSubreport).ReportSource.Bands.GetBandByType(GetType(ReportHeaderBand)), ReportHeaderBand)
                Dim h As Integer = 0
                For Each c As XRControl In band.Controls
                    h = Math.Max(h, c.Top + calcHeight(c))
                Next
                Return h

            ElseIf TypeOf ctrl Is XRPanel Then

                Dim h As Integer = 0
                For Each c As XRControl In ctrl.Controls
                    h = Math.Max(h, c.Top + calcHeight(c))
                Next
                Return h

            Else
                Return ctrl.Height
            End If
        End Function

        ''' <summary>
        ''' The position moves only while autoAdvance is set.
        ''' </summary>
        Private Sub advance(pixels As Integer)
            If autoAdvance Then position += pixels
        End Sub

        ''' <summary>
        ''' Trims any control that reaches past pWidth. It recurses into each subreport's source
        ''' with the width reduced by the subreport's Left.
        ''' </summary>
        Private Sub adjustWidths(ByRef rep As XtraReport, pWidth As Integer)

            For Each reportBand As Band In rep.Bands
                For Each ctrl As XRControl In reportBand.Controls
                    If ctrl.Width + ctrl.Left > pWidth Then ctrl.Width = pWidth - ctrl.Left
                    If TypeOf ctrl Is XRSubreport Then
                        With CType(ctrl, XRSubreport)
                            If Not .ReportSource Is Nothing Then
                                adjustWidths(.ReportSource, pWidth - .Left)
                            End If
                        End With
                    End If
                Next
            Next

        End Sub

    End Class

End Module
