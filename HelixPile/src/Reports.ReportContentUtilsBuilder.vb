' Loads language-specific text blocks for reports, fills in project placeholders, and builds
' report pieces with DevExpress XtraReports. ReportContent reads bracket-headed block files into
' the shared files dictionary, keyed by file name, and resolves image paths named in those blocks.
' Utils writes bitmaps as Base64 into XML, adds an information strip below an image, and builds or
' reshapes tables held as string arrays indexed (column, row). XtraReportBuilder stacks controls
' down one report header band, using a running vertical position. getReport attaches that band and
' fits widths to the page.
Imports System.Xml
Imports DevExpress.XtraPrinting

Partial Module Reports

    Partial Public Class ReportContent

        ''' <summary>
        ''' Takes the block text as a relative or absolute image path and tries candidates in order:
        ''' the path as given, then under fileDir, then under imageDir, then under fileDir's parent.
        ''' Returns Nothing if the block is empty, no candidate exists, or anything throws.
        ''' </summary>
        Public Shared Function getImage(ByRef fileName As String, ByRef blockName As String) As Bitmap
            Try
                Dim str As String = getBlock(fileName, blockName)
                If str Is Nothing Or str = "" Then Return Nothing
                ' Both separator spellings map to the same folder, so blocks may use either form.
                ' String.Replace is case-sensitive, so other capitalisations are left unchanged.
                str = str.Replace("report/image/", "Report\Images\")
                str = str.Replace("report\image\", "Report\Images\")

                Dim file As String = str

                If Not IO.File.Exists(file) Then file = fileDir & str
                ' Prefixing fileDir can double the folder name (for example fileDir ending in
                ' "Report\" plus "Report\Images\a.png"), so the repeated segment is collapsed to
                ' one.
                file = file.Replace("Report\Report\", "Report\")
                If Not IO.File.Exists(file) Then file = imageDir & str
                If Not IO.File.Exists(file) Then
                    ' This last candidate is not tested here; the Exists check below decides
                    ' whether any candidate worked.
                    file = fileDir & "..\" & str
                End If

                If IO.File.Exists(file) Then
                    ' Image.FromFile keeps the file open for as long as the returned image lives.
                    Return Bitmap.FromFile(file)
                Else
                    Return Nothing
                End If

            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Reads fileDir &amp; name &amp; "_" &amp; language code &amp; ".txt" (for "help" in
        ''' English, "help_ENG.txt"). A line whose trimmed text starts with "[" and ends with "]"
        ''' opens a block; the header, brackets included, becomes the key, and the following
        ''' non-empty lines become the value. If the file does not exist, files is left unchanged.
        ''' </summary>
        Private Shared Sub loadFile(ByRef fileName As String)

            Dim path As String = fileDir & fileName & "_" & fileLang() & ".txt"
            Dim reader As IO.StreamReader

            If (IO.File.Exists(path)) Then

                Try
                    reader = New IO.StreamReader(path, System.Text.Encoding.Default)

                    Dim d As New Dictionary(Of String, String)

                    ' Removing first lets a reload replace an earlier entry instead of failing on
                    ' a duplicate key.
                    If (files.ContainsKey(fileName)) Then files.Remove(fileName)
                    files.Add(fileName, d)

                    Dim line As String
                    Dim line_trim As String
                    Dim block As String = Nothing
                    Dim content As String = ""

                    Do While reader.EndOfStream = False
                        line = reader.ReadLine
                        line_trim = line.Trim
                        ' Detection uses the trimmed line, so "  [intro]  " counts as a header and
                        ' is stored as "[intro]".
                        If line_trim.StartsWith("[") And line_trim.EndsWith("]") Then
                            If Not (block Is Nothing) Then
                                If (enableVariableReplacement) Then content = replaceVariables(content)
                                ' A repeated header makes Add throw; the Catch below absorbs it,
                                ' and the dictionary keeps only the blocks stored before that
                                ' point.
                                d.Add(block, content)
                                content = ""
                            End If

                            block = line_trim
                        ElseIf line <> "" Then
                            ' Only truly empty lines are skipped; whitespace-only lines are kept.
                            ' Lines "a", "", "b" give "a" & vbNewLine & "b", with no leading
                            ' newline.
                            content = content & IIf(content = "", "", vbNewLine) & line
                        End If
                    Loop

                    ' No header follows the final block, so it is stored here after the loop.
                    If Not (block Is Nothing) Then
                        If (enableVariableReplacement) Then content = replaceVariables(content)
                        d.Add(block, content)
                    End If


                Catch ex As Exception

                End Try

            End If

            Try
                ' Closing has its own Try, so the routine ends quietly when no reader was opened.
                reader.Close()
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Upper-cases the first three letters of the current language name, so "German" gives
        ''' "GER". Names shorter than three characters make Substring throw.
        ''' </summary>
        Private Shared Function fileLang() As String
            Return currentLanguage.name.Substring(0, 3).ToUpper
        End Function

        ''' <summary>
        ''' Uses the default design section and default stage.
        ''' </summary>
        Private Shared Function replaceVariables(ByRef text As String) As String
            Return replaceVariables(text, defaultDesignSectionIndex, defaultStageIndex)
        End Function

        ''' <summary>
        ''' Uses the given design section with the default stage.
        ''' </summary>
        Private Shared Function replaceVariables(ByRef text As String, ByVal designSectionIndex As Integer) As String
            Return replaceVariables(text, designSectionIndex, defaultStageIndex)
        End Function

        ''' <summary>
        ''' Each placeholder is a literal token swapped with String.Replace. Project fields come
        ''' from DesignSections(designSectionIndex), so an index outside that collection throws to
        ''' the caller.
        ''' </summary>
        Private Shared Function replaceVariables(ByVal text As String, ByVal designSectionIndex As Integer, ByVal stageIndex As Integer) As String

            text = text.Replace("{project_name}", DesignSections(designSectionIndex).ProjectInfo.Name)
            text = text.Replace("{company_name}", DesignSections(designSectionIndex).ProjectInfo.Company)
            text = text.Replace("{engineer_name}", DesignSections(designSectionIndex).ProjectInfo.Engineer)
            text = text.Replace("{file_number}", DesignSections(designSectionIndex).ProjectInfo.FileNumber)
            ' Both date tokens use Date.Now in the current culture's default format.
            text = text.Replace("{current_time_stamp}", Date.Now.ToString)
            text = text.Replace("{current_date}", Date.Now.ToShortDateString)
            text = text.Replace("{design_section_number}", designSectionIndex.ToString)
            text = text.Replace("{design_section_name}", DesignSections(designSectionIndex).Name)
            text = text.Replace("{file_name_full}", MyProjectFilename)

            Try
                If MyProjectFilename = "" Or MyProjectFilename Is Nothing Then

                    text.Replace("{project_name}", "Untitled")

                Else

                    ' fPos is the last separator of either kind, and fPosExt is the last dot. For
                    ' "C:\proj\pile.hxp", fPos is 7 and fPosExt is 12, so Substring(8, 4) gives
                    ' "pile".
                    Dim fPos As Integer = Math.Max(MyProjectFilename.LastIndexOf("\"), MyProjectFilename.LastIndexOf("/"))
                    Dim fPosExt As Integer = MyProjectFilename.LastIndexOf(".")

                    ' With no separator (-1) or one only at index 0, the whole file name is used.
                    ' A dot placed before the last separator gives a negative length; Substring
                    ' then throws, and the Catch leaves text unchanged.
                    If fPos > 0 Then
                        text = text.Replace("{project_name}", IIf(fPosExt > 0, MyProjectFilename.Substring(fPos + 1, fPosExt - fPos - 1), MyProjectFilename.Substring(fPos + 1)))
                    Else
                        text = text.Replace("{project_name}", MyProjectFilename)
                    End If

                End If


            Catch ex As Exception

            End Try


            Return text
        End Function

    End Class

    ''' <summary>
    ''' Shared drawing, XML and table helpers that keep no state.
    ''' </summary>
    Public Class Utils

        ''' <summary>
        ''' GDI DeleteObject frees the native handle that Bitmap.GetHbitmap creates.
        ''' </summary>
        Private Declare Function DeleteObject Lib "gdi32.dll" (ByVal hObject As IntPtr) As Boolean

        ''' <summary>
        ''' Fixed owner text drawn in the information rectangle.
        ''' </summary>
        Public Shared Function infoRectOwner() As String
            Return "ZalreRel LCC"
        End Function

        Public Shared Function infoRectVersion() As String
            ' VersionNonHelical picks which of two product titles is shown.
            If VersionNonHelical Then
                Return "DaldaDex 2026"
            Else
                Return "HelixPile 2026"
            End If
        End Function

        ''' <summary>
        ''' True only when ":\" starts at index 1, as in "C:\data". "C:/data", UNC paths such as
        ''' "\\server\share" and relative paths all give False.
        ''' </summary>
        Public Shared Function isAbsolutePath(ByRef path As String) As Boolean
            If path.IndexOf(":\") = 1 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Writes the image as BMP bytes, Base64-encoded, at the writer's current position, so the
        ''' caller must already have opened the enclosing element.
        ''' </summary>
        Public Shared Sub writeImageToXML(ByRef bmp As Bitmap, ByRef xml As XmlTextWriter)
            'save as bmp (alernative: convert to format32bppArgb as it doesn't use a palette)
            Dim hBmp As IntPtr = bmp.GetHbitmap
            ' FromHbitmap copies the GDI bitmap into a new managed bitmap, so the native handle
            ' can be deleted right after.
            Dim tempBmp As Bitmap = Bitmap.FromHbitmap(hBmp)
            DeleteObject(hBmp)
            Dim stream As New IO.MemoryStream

            tempBmp.Save(stream, System.Drawing.Imaging.ImageFormat.Bmp)

            Dim data() As Byte = stream.ToArray()
            xml.WriteBase64(data, 0, data.Length)
            stream.Dispose()
            tempBmp.Dispose()
        End Sub

        Public Shared Function insertInfoRectangle(ByRef bmp As Bitmap, ByRef title As String, ByRef author As String, ByRef company As String, ByRef owner As String, ByRef version As String, ByRef fileName As String, ByRef time As String) As Bitmap
            ' Uses the shared logoImage as the logo.
            Return insertInfoRectangle(bmp, title, author, company, owner, version, fileName, time, logoImage)
        End Function

        ''' <summary>
        ''' Returns a new 32bpp bitmap 60 px taller than bmp, with bmp drawn at the top and a framed
        ''' strip below. The strip's left part is split at x = 200 into company/author and title
        ''' areas over a 20 px file-name row. A 150 px column on the right has three rows: owner,
        ''' version and time. The input bitmap is not changed.
        ''' </summary>
        Public Shared Function insertInfoRectangle(ByRef bmp As Bitmap, ByRef title As String, ByRef author As String, ByRef company As String, ByRef owner As String, ByRef version As String, ByRef fileName As String, ByRef time As String, ByRef logo As Bitmap) As Bitmap

            Dim boxSplit As Integer = 200
            Dim boxWidth As Integer = 150

            Dim boxHeight As Integer = 60
            Dim titleBoxHeight As Integer = 20

            Dim width As Integer = bmp.Width
            ' The extra boxHeight rows below the source image hold the strip.
            Dim height As Integer = bmp.Height + boxHeight

            Dim result As New Bitmap(width, height, Imaging.PixelFormat.Format32bppArgb)

            Dim g As Graphics = Graphics.FromImage(result)
            Dim pen As New Pen(Color.Black, 1)
            Dim font As Font

            g.Clear(Color.White)
            g.DrawImage(bmp, 0, 0)

            g.DrawLine(pen, 1, 1, width - 1, 1)
            g.DrawLine(pen, 1, 1, 1, height - 1)
            g.DrawLine(pen, 1, height - 1, width - 1, height - 1)
            g.DrawLine(pen, width - 1, 1, width - 1, height - 1)
            g.DrawLine(pen, 1, height - boxHeight, width - 1, height - boxHeight)
            g.DrawLine(pen, 1, height - titleBoxHeight, width - boxWidth, height - titleBoxHeight)
            ' CInt(60 * 0.666) = 40 and CInt(60 * 0.333) = 20, so the right column is split into
            ' three 20 px rows.
            g.DrawLine(pen, width - boxWidth, height - CInt(boxHeight * 0.666), width - 1, height - CInt(boxHeight * 0.666))
            g.DrawLine(pen, width - boxWidth, height - CInt(boxHeight * 0.333), width - 1, height - CInt(boxHeight * 0.333))

            ' The divider sits at a fixed x = 200, whatever the width; it spans only the upper 40
            ' px of the strip, above the file-name row.
            g.DrawLine(pen, boxSplit, height - boxHeight, boxSplit, height - titleBoxHeight)
            g.DrawLine(pen, width - boxWidth, height - boxHeight, width - boxWidth, height - 1)

            font = New Font("Times New Roman", 9, FontStyle.Regular)
            ' Company text goes 2 px below the strip top and author text 22 px below it, each
            ' after the prefix lstr(347) or lstr(346).
            g.DrawString(lstr(346) & author, font, Brushes.Black, 6, height - boxHeight + 22)
            g.DrawString(lstr(347) & company, font, Brushes.Black, 6, height - boxHeight + 2)
            g.DrawString(fileName, font, Brushes.Black, 6, height - titleBoxHeight + 2)

            font.Dispose()
            font = New Font("Times New Roman", 7, FontStyle.Regular)
            g.DrawString(owner, font, Brushes.Black, width - boxWidth + 5, height - boxHeight + 3)
            g.DrawString(version, font, Brushes.Black, width - boxWidth + 5, height - CInt(boxHeight * 0.666) + 3)
            g.DrawString(time, font, Brushes.Black, width - boxWidth + 5, height - CInt(boxHeight * 0.333) + 3)


            font.Dispose()
            font = New Font("Times New Roman", 10, FontStyle.Regular)
            ' Centres the title between x = 200 and width - 150. For width 800 the centre is 425,
            ' and half the measured text width is subtracted from it.
            g.DrawString(title, font, Brushes.Black, CInt((boxSplit + (width - boxWidth)) / 2) - CInt(g.MeasureString(title, font).Width / 2), height - boxHeight + 8)

            font.Dispose()
            pen.Dispose()
            ' The Graphics, pen and fonts are disposed here; the returned bitmap belongs to the
            ' caller.
            g.Dispose()

            Return result
        End Function

        ''' <summary>
        ''' Cell text comes from data(column, row). Header rows get headerColor and body rows
        ''' alternate between backColor1 and backColor2. If anything throws, including data smaller
        ''' than the column and row counts, Nothing is returned.
        ''' </summary>
        Public Shared Function createTable(ByVal rowCount As Integer, ByVal rowHeight As Integer, ByRef columnWidths() As Integer, ByRef data(,) As String, ByVal borders As BorderSide, ByVal font As Font, ByRef foreColor As Color, ByRef backColor1 As Color, ByRef backColor2 As Color, ByVal headerRows As Integer, ByRef headerColor As Color) As DevExpress.XtraReports.UI.XRTable
            ' Before sizing, rowHeight is raised to at least 1.2 times the font height. A 16 px
            ' font gives 19.2, which becomes 19 when stored as an Integer.
            Try
                'Sicherheit
                If rowHeight < font.Height * 1.2 Then rowHeight = font.Height * 1.2

                'Dimensionierung berechnen
                Dim tableWidth As Integer = 0
                ' Table width is the sum of column widths; {100, 50, 50} gives 200.
                For x As Integer = columnWidths.GetLowerBound(0) To columnWidths.GetUpperBound(0)
                    tableWidth = tableWidth + columnWidths(x)
                Next

                'Tabelle anlegen
                Dim tbl As New DevExpress.XtraReports.UI.XRTable
                ' BeginInit and EndInit wrap the building of rows and cells.
                tbl.BeginInit()
                tbl.Rows.Clear()
                tbl.Borders = borders
                tbl.Size = New Size(tableWidth, rowHeight * rowCount)

                'Zeilen anlegen
                For i As Integer = 0 To rowCount - 1
                    Dim row As New DevExpress.XtraReports.UI.XRTableRow
                    row.Cells.Clear()
                    row.Size = New Size(tableWidth, rowHeight)
                    ' Rows and cells neither grow nor shrink, so the table stays rowHeight *
                    ' rowCount tall.
                    row.CanGrow = False
                    row.CanShrink = False

                    'Zellen anlegen
                    For y As Integer = columnWidths.GetLowerBound(0) To columnWidths.GetUpperBound(0)
                        Dim cell As New DevExpress.XtraReports.UI.XRTableCell
                        cell.TextAlignment = TextAlignment.MiddleCenter
                        cell.Size = New Size(columnWidths(y), rowHeight)
                        cell.Font = font
                        cell.CanGrow = False
                        cell.CanShrink = False
                        cell.ForeColor = foreColor
                        If i < headerRows Then
                            cell.BackColor = headerColor
                        Else
                            ' The stripe parity counts from the header. With headerRows = 1, row 1
                            ' gives (1 + 1) Mod 2 = 0 and gets backColor1, and row 2 gets
                            ' backColor2.
                            If ((i + headerRows) Mod 2) = 0 Then
                                cell.BackColor = backColor1
                            Else
                                cell.BackColor = backColor2
                            End If
                        End If
                        ' If data is Nothing, every cell is left blank, giving an empty grid.
                        If Not (data Is Nothing) Then cell.Text = data(y, i)
                        row.Cells.Add(cell)
                    Next

                    'Zeile der Tabelle hinzufügen
                    tbl.Rows.Add(row)
                Next

                'Tabelle abschließen
                tbl.EndInit()

                Return tbl

            Catch ex As Exception

            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Inserts a single header row.
        ''' </summary>
        Public Shared Function addHeaderRow(ByRef table(,) As String) As Object
            addHeaderRow(table, 1)
        End Function

        ''' <summary>
        ''' Adds count rows by growing the second (row) dimension, then moves each old row down by
        ''' count. Rows 0 to count-1 keep their old text until overwritten. For rows r0, r1, r2 with
        ''' count = 1, the result is r0, r0, r1, r2.
        ''' </summary>
        Public Shared Function addHeaderRow(ByRef table(,) As String, ByVal count As Integer) As Object
            Try
                Dim maxX As Integer = table.GetUpperBound(0)
                Dim maxY As Integer = table.GetUpperBound(1)
                ' ReDim Preserve may change only the last dimension, which is why rows are the
                ' second index.
                ReDim Preserve table(maxX, maxY + count)

                Dim x2 As Integer
                ' Copying from the last row upward moves each row before anything overwrites it.
                For x1 As Integer = maxY To 0 Step -1
                    x2 = x1 + count
                    For x As Integer = 0 To maxX
                        table(x, x2) = table(x, x1)
                    Next
                Next
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Copies a w-by-h window starting at column x, row y. For x = 1, y = 2, w = 2, h = 1,
        ''' result(0,0) = table(1,2) and result(1,0) = table(2,2). Any index outside table makes it
        ''' return Nothing.
        ''' </summary>
        Public Shared Function getSubArray(ByRef table(,) As String, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As String(,)
            Try
                Dim result(w - 1, h - 1) As String

                For ix As Integer = 0 To w - 1
                    For iy As Integer = 0 To h - 1
                        result(ix, iy) = table(ix + x, iy + y)
                    Next
                Next

                Return result
            Catch ex As Exception
            End Try
            Return Nothing
        End Function

    End Class

    Partial Public Class XtraReportBuilder
        ''' <summary>
        ''' Used by the label methods when they are passed no font.
        ''' </summary>
        Private Shared defaultFont As New Font("Times New Roman", 10, FontStyle.Regular)

        Private report As DevExpress.XtraReports.UI.XtraReport = Nothing
        Private band As DevExpress.XtraReports.UI.ReportHeaderBand = Nothing
        Private keepTogether As DevExpress.XtraReports.UI.XRPanel = Nothing
        ''' <summary>
        ''' Next free vertical offset in the band where the next control is placed.
        ''' </summary>
        Private position As Integer
        Private autoAdvance As Boolean

        Public Sub New()
            report = New DevExpress.XtraReports.UI.XtraReport
            band = New DevExpress.XtraReports.UI.ReportHeaderBand
            band.Height = 0
            position = 0
            autoAdvance = True
        End Sub

        ''' <summary>
        ''' Clearing the bands first means repeated calls attach the single band only once.
        ''' </summary>
        Public Function getReport() As DevExpress.XtraReports.UI.XtraReport
            report.Bands.Clear()
            report.Bands.Add(band)
            adjustWidths(report, pageWidth)
            Return report
        End Function

        Public Function getBand() As DevExpress.XtraReports.UI.Band
            Return band
        End Function

        Public Sub setAutoAdvance(ByVal advance As Boolean)
            autoAdvance = advance
        End Sub

        Public Function getAutoAdvance() As Boolean
            Return autoAdvance
        End Function

        ''' <summary>
        ''' A call while a panel is already open is ignored; the new panel starts at the current
        ''' position and spans the page width.
        ''' </summary>
        Public Sub beginKeepTogether()
            If keepTogether Is Nothing Then
                keepTogether = New DevExpress.XtraReports.UI.XRPanel
                keepTogether.Left = 0
                keepTogether.Top = position
                keepTogether.Width = pageWidth()
            End If
        End Sub

        ''' <summary>
        ''' Panel height is the lowest child bottom: children at Top 0 with height 20 and at Top 25
        ''' with height 30 give 55. The panel is then added to the band, and the field is cleared so
        ''' the next begin starts fresh.
        ''' </summary>
        Public Sub endKeepTogether()
            If Not (keepTogether Is Nothing) Then
                Dim height As Integer
                keepTogether.Height = 0

                For Each ctrl As DevExpress.XtraReports.UI.XRControl In keepTogether.Controls
                    height = calcHeight(ctrl)
                    If keepTogether.Height < ctrl.Top + height Then
                        keepTogether.Height = ctrl.Top + height
                    End If
                Next

                band.Controls.Add(keepTogether)
                keepTogether = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Moves the position down by pixels (10 by default) and returns the new offset; a negative
        ''' value moves it up.
        ''' </summary>
        Public Function addSpace(Optional ByVal pixels As Integer = 10) As Integer
            position = position + pixels
            Return position
        End Function

        ''' <summary>
        ''' Wraps the report in a zero-height subreport at the current position, spanning from left
        ''' to the page edge, and passes 1 to advance. Nothing adds nothing, and the same report is
        ''' returned.
        ''' </summary>
        Public Function addSubreport(ByVal left As Integer, ByRef subreport As DevExpress.XtraReports.UI.XtraReport) As DevExpress.XtraReports.UI.XtraReport
            If Not (subreport Is Nothing) Then
                Dim sub2 As New DevExpress.XtraReports.UI.XRSubreport
                sub2.ReportSource = subreport
                sub2.Height = 0
                sub2.Width = pageWidth() - left
                sub2.Top = position
                sub2.Left = left
                addControl(sub2)
                advance(1)
            End If
            Return subreport
        End Function

        ''' <summary>
        ''' The break is placed at the current position, and 4 is passed to advance.
        ''' </summary>
        Public Function addPageBreak() As DevExpress.XtraReports.UI.XRPageBreak
            Dim pb As New DevExpress.XtraReports.UI.XRPageBreak
            pb.Top = position
            addControl(pb)
            advance(4)
            Return pb
        End Function

        Public Function addLine(ByVal left As Integer, ByRef text As String, ByRef font As Font) As DevExpress.XtraReports.UI.XRLabel
            Return addLine(left, pageWidth() - left, text, font)
        End Function

        ''' <summary>
        ''' The label is as tall as its font and cannot grow, and exactly that height is passed to
        ''' advance.
        ''' </summary>
        Public Function addLine(ByVal left As Integer, ByVal width As Integer, ByRef text As String, ByRef font As Font) As DevExpress.XtraReports.UI.XRLabel
            Dim lbl As New DevExpress.XtraReports.UI.XRLabel
            lbl.Text = text
            lbl.Font = IIf(font Is Nothing, defaultFont, font)
            lbl.Top = position
            lbl.Left = left
            lbl.Height = lbl.Font.Height
            lbl.Width = width
            lbl.CanGrow = False

            addControl(lbl)
            advance(lbl.Height)

            Return lbl
        End Function

        ''' <summary>
        ''' Nothing or empty text adds nothing and returns Nothing. Otherwise the label is placed as
        ''' a single line, so position advances by one line's height before multiline, grow and
        ''' shrink are turned on.
        ''' </summary>
        Public Function addLines(ByVal left As Integer, ByRef text As String, ByRef font As Font) As DevExpress.XtraReports.UI.XRLabel
            If text Is Nothing Or text = "" Then Return Nothing

            Dim lbl As DevExpress.XtraReports.UI.XRLabel = addLine(left, pageWidth() - left, text, font)
            lbl.Multiline = True
            lbl.CanGrow = True
            lbl.CanShrink = True

            Return lbl
        End Function

        Public Function addText(ByVal left As Integer, ByRef text As String, ByVal font As Font) As DevExpress.XtraReports.UI.XRLabel
            Return addText(left, pageWidth() - left, text, font)
        End Function

        ''' <summary>
        ''' Puts a growable multiline label in its own one-band report and embeds that as a
        ''' zero-height subreport at the current position, passing 1 to advance. The local band
        ''' hides the field of the same name, and the returned label belongs to the inner report.
        ''' </summary>
        Public Function addText(ByVal left As Integer, ByVal width As Integer, ByRef text As String, ByVal font As Font) As DevExpress.XtraReports.UI.XRLabel
            Dim rep As New DevExpress.XtraReports.UI.XtraReport
            Dim band As New DevExpress.XtraReports.UI.ReportHeaderBand
            band.Height = 0
            Dim lbl As New DevExpress.XtraReports.UI.XRLabel
            lbl.Text = text
            lbl.CanGrow = True
            lbl.CanShrink = True
            lbl.Left = 0
            lbl.Top = 0
            lbl.Width = width
            lbl.Multiline = True
            lbl.Font = IIf(font Is Nothing, defaultFont, font)
            band.Controls.Add(lbl)
            rep.Bands.Add(band)

            Dim sub2 As New DevExpress.XtraReports.UI.XRSubreport

            sub2.Height = 0
            sub2.Top = position
            sub2.Left = left

            sub2.ReportSource = rep
            addControl(sub2)
            advance(1)

            Return lbl
        End Function

        ''' <summary>
        ''' Untitled table with black text, white and light cyan body stripes, and a light cyan
        ''' header.
        ''' </summary>
        Public Function addTable(ByVal left As Integer, ByRef columnWidths() As Integer, ByRef data(,) As String, ByVal borders As BorderSide, ByVal font As Font, ByVal headerRows As Integer, Optional ByVal keepTogether As Boolean = True) As DevExpress.XtraReports.UI.XRTable
            Return addTable(left, Nothing, columnWidths, data, borders, font, Color.Black, Color.White, Color.LightCyan, headerRows, Color.LightCyan, keepTogether)
        End Function

        ''' <summary>
        ''' Same default colours as the untitled form, passing title through.
        ''' </summary>
        Public Function addTable(ByVal left As Integer, ByRef title As String, ByRef columnWidths() As Integer, ByRef data(,) As String, ByVal borders As BorderSide, ByVal font As Font, ByVal headerRows As Integer, Optional ByVal keepTogether As Boolean = True) As DevExpress.XtraReports.UI.XRTable
            Return addTable(left, title, columnWidths, data, borders, font, Color.Black, Color.White, Color.LightCyan, headerRows, Color.LightCyan, keepTogether)
        End Function

    End Class

End Module
