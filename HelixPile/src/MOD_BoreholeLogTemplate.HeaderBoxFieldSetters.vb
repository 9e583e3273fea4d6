' Builds the fixed cells of a borehole log page. Each public Sub sizes and places this HeaderBox
' through Rect, then appends AdjustableText items to Texts. An item is either a literal caption or
' a field that carries a TextType code, plus a TextSubType in the lab table, in place of text. The
' cells form three layouts: a header grid 770 wide with a 55-high top row and 22-high rows below
' it, a bottom title block placed from the HPAGE and WIDTH_PAGE arguments, and a four-row lab
' table whose Y values start at 0. No setter clears Texts, so calling two setters on one box keeps
' both sets of texts, while the later call's Rect values overwrite the earlier ones and any
' coordinate it skips keeps its old value. Widths are Rect.Width minus the text's X minus a
' margin, which treats each text's X as measured from the box's left edge.
Imports DeepEx
Imports DeepEx.Linq
Imports DeepEx.WinForms.Controls
Imports System.Diagnostics.Eventing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Xml.Serialization

Partial Module MOD_BoreholeLogTemplate

    Partial Public Class HeaderBox

        ''' <summary>
        ''' Sets only the size. Rect.X and Rect.Y keep their prior values, so the box lands at the
        ''' top-left only while both are still zero.
        ''' </summary>
        Public Sub SetProjectTopLeft()
            ' The 440 width is also the left edge that SetBoringName gives its box, so these two
            ' widths must change together.
            Rect.Width = 440
            Rect.Height = 55
            Dim labelText, nameText, secondText As AdjustableText
            ' fnt is reassigned rather than altered, so each AdjustableText keeps the font it was
            ' built with.
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 12.0F)
            ' The caption gets a position and text but no Width or Height, unlike the field beside
            ' it, which is sized to fill the box.
            labelText = New AdjustableText(fnt)
            labelText.Text = "PROJECT:"
            labelText.X = 5
            labelText.Y = 5
            Texts.Add(labelText)
            fnt = New System.Drawing.Font("Arial", 10.0F, System.Drawing.FontStyle.Bold)
            nameText = New AdjustableText(fnt)
            nameText.HorizontalAligment = 1
            nameText.X = 100
            nameText.Y = 5
            ' 440 - 100 - 5 = 335, so the name field runs from 100 to 435 inside the box, leaving
            ' a 5 px right margin.
            nameText.Width = Rect.Width - nameText.X - 5
            ' With Y = 5 and Height 20 the name field occupies 5 to 25, and the second line below
            ' starts 2 px later at 27.
            nameText.Height = 20
            ' TextType 12 here and 20 on the next field are the same codes SetProjectBottomCenter
            ' uses, so both boxes carry the same pair of fields.
            nameText.TextType = 12
            Texts.Add(nameText)
            fnt = New System.Drawing.Font("Arial", 10.0F)
            secondText = New AdjustableText(fnt)
            secondText.HorizontalAligment = 1
            secondText.X = 100
            ' 27 + 20 = 47, which leaves 8 px before the 55 box bottom.
            secondText.Y = 27
            ' The width comes from nameText.X, not secondText.X. Both are 100, giving 440 - 100 -
            ' 5 = 335, so moving nameText.X also changes this width.
            secondText.Width = Rect.Width - nameText.X - 5
            secondText.Height = 20
            secondText.TextType = 20
            Texts.Add(secondText)
        End Sub

        ''' <summary>
        ''' Leaves Rect.Y untouched, so this box shares the top row with the project box only while
        ''' Y is zero. Starting at X = 440, the two boxes together span 770.
        ''' </summary>
        Public Sub SetBoringName()
            ' 440 + 330 = 770, the same right edge as the logged-by box and the lab table.
            Rect.Width = 330
            Rect.Height = 55
            Rect.X = 440
            Dim labelText, nameText, secondText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 12.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Log of Boring:"
            labelText.X = 5
            labelText.Y = 5
            Texts.Add(labelText)
            ' At 14 pt bold this is the largest font in the header grid.
            fnt = New System.Drawing.Font("Arial", 14.0F, System.Drawing.FontStyle.Bold)
            nameText = New AdjustableText(fnt)
            nameText.HorizontalAligment = 1
            nameText.X = 100
            nameText.Y = 5
            ' 330 - 100 - 10 = 220. The second line below also uses nameText.X, so both lines stay
            ' equally wide.
            nameText.Width = Rect.Width - nameText.X - 10
            nameText.Height = 20
            ' TextType 1 marks the boring name field; it appears in no other setter here.
            nameText.TextType = 1
            Texts.Add(nameText)
            fnt = New System.Drawing.Font("Arial", 10.0F)
            secondText = New AdjustableText(fnt)
            ' The second line uses alignment 2 while the name above uses 1, so the two lines align
            ' differently inside the same 220 px span.
            secondText.HorizontalAligment = 2
            secondText.X = 100
            ' Y = 30 with Height 20 ends at 50, inside the 55-high box.
            secondText.Y = 30
            secondText.Width = Rect.Width - nameText.X - 10
            secondText.Height = 20
            secondText.TextType = 27
            Texts.Add(secondText)
        End Sub

        ''' <summary>
        ''' Under the 55-high top row the left side uses 22-high rows at Y = 55, 77, 99, 121 and
        ''' 143. Each row is either one 440-wide box or a 250 + 190 pair.
        ''' </summary>
        Public Sub SetProjectLatLong()
            ' Placement = 1 is set by every header-grid setter below the top row, but not by the
            ' two top-row setters, SetSampleColumnMerge, the bottom boxes or the lab table cells.
            Placement = 1
            Rect.Width = 440
            Rect.Height = 22
            Rect.X = 0
            ' 55 is the top row's height, so this row begins right under the project and boring
            ' boxes.
            Rect.Y = 55
            Dim longitudeLabel, longitudeValue, latitudeLabel, latitudeValue As AdjustableText
            ' All four texts in this row use 9 pt, while the other rows in the grid use 10 pt.
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 9.0F)
            longitudeLabel = New AdjustableText(fnt)
            longitudeLabel.Text = "Longitude:"
            longitudeLabel.X = 5
            longitudeLabel.Y = 3
            Texts.Add(longitudeLabel)
            ' A new Font is built for each text even when the size matches, so no two
            ' AdjustableText items share a Font instance.
            fnt = New System.Drawing.Font("Arial", 9.0F)
            longitudeValue = New AdjustableText(fnt)
            longitudeValue.HorizontalAligment = 0
            longitudeValue.X = 100
            longitudeValue.Y = 3
            ' This width is fixed at 100 rather than derived from Rect.Width, so widening the box
            ' does not move the latitude label or the value after it.
            longitudeValue.Width = 100
            longitudeValue.Height = 20
            ' The longitude field uses TextType 17 and the latitude field uses 16.
            longitudeValue.TextType = 17
            Texts.Add(longitudeValue)
            fnt = New System.Drawing.Font("Arial", 9.0F)
            latitudeLabel = New AdjustableText(fnt)
            latitudeLabel.HorizontalAligment = 0
            latitudeLabel.Text = "Latitude:"
            ' The latitude label starts at X = 200, which is exactly where the 100-wide longitude
            ' value field ends.
            latitudeLabel.X = 200
            latitudeLabel.Y = 3
            Texts.Add(latitudeLabel)
            fnt = New System.Drawing.Font("Arial", 9.0F)
            latitudeValue = New AdjustableText(fnt)
            latitudeValue.HorizontalAligment = 0
            ' The label starts at 200 and the value at 310, leaving 110 px for the "Latitude:"
            ' caption.
            latitudeValue.X = 310
            latitudeValue.Y = 3
            ' 440 - 310 - 4 = 126.
            latitudeValue.Width = Rect.Width - latitudeValue.X - 4
            latitudeValue.Height = 20
            latitudeValue.TextType = 16
            Texts.Add(latitudeValue)
        End Sub

        Public Sub SetDateStart()
            Placement = 1
            Rect.Width = 250
            Rect.Height = 22
            ' 77 = 55 + 22, the second 22-high row under the top row.
            Rect.Y = 77
            Rect.X = 0
            Dim labelText, valueText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 9.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Date started:"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
            fnt = New System.Drawing.Font("Arial", 9.0F)
            valueText = New AdjustableText(fnt)
            valueText.HorizontalAligment = 0
            ' X = 100 is relative to this box, so the value's left edge on the page is 100.
            valueText.X = 100
            valueText.Y = 3
            ' 250 - 100 - 5 = 145.
            valueText.Width = Rect.Width - valueText.X - 5
            valueText.Height = 20
            ' TextType 5 is the start date, and SetDateComplete uses 6 for the completion date.
            valueText.TextType = 5
            Texts.Add(valueText)
        End Sub

        Public Sub SetDateComplete()
            Placement = 1
            Rect.Width = 190
            Rect.Height = 22
            ' Same Y as SetDateStart, so the two boxes share one row and together span 0 to 440.
            Rect.Y = 77
            ' X = 250 starts directly after the 250-wide start-date box in the same row.
            Rect.X = 250
            Dim labelText, valueText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 9.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Date completed:"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
            fnt = New System.Drawing.Font("Arial", 9.0F)
            valueText = New AdjustableText(fnt)
            valueText.HorizontalAligment = 0
            ' Relative to the box at 250, this value starts at 350 on the page.
            valueText.X = 100
            valueText.Y = 3
            ' 190 - 100 - 5 = 85, the narrowest value field in the header.
            valueText.Width = Rect.Width - valueText.X - 5
            valueText.Height = 20
            valueText.TextType = 6
            Texts.Add(valueText)
        End Sub

        Public Sub SetDrillMethod()
            Placement = 1
            Rect.Width = 440
            Rect.Height = 22
            ' 99 = 77 + 22, the third row, which is still beside the 66-high logged-by box that
            ' ends at 121.
            Rect.Y = 99
            Rect.X = 0
            Dim labelText, valueText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Drill method:"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
            ' Only the value is bold; the caption beside it uses the plain 10 pt font.
            fnt = New System.Drawing.Font("Arial", 10.0F, System.Drawing.FontStyle.Bold)
            valueText = New AdjustableText(fnt)
            valueText.HorizontalAligment = 0
            valueText.X = 100
            valueText.Y = 3
            ' 440 - 100 - 5 = 335, the same span as the project name field.
            valueText.Width = Rect.Width - valueText.X - 5
            valueText.Height = 20
            valueText.TextType = 24
            Texts.Add(valueText)
        End Sub

        Public Sub SetHammerDrop()
            Placement = 1
            Rect.Width = 250
            Rect.Height = 22
            ' 121 = 99 + 22, the first row below the logged-by box's bottom edge.
            Rect.Y = 121
            Rect.X = 0
            Dim labelText, valueText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Hammer drop:"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
            fnt = New System.Drawing.Font("Arial", 10.0F)
            valueText = New AdjustableText(fnt)
            valueText.HorizontalAligment = 0
            valueText.X = 100
            valueText.Y = 3
            ' 250 - 100 - 5 = 145, the same as the start date field in the row above.
            valueText.Width = Rect.Width - valueText.X - 5
            valueText.Height = 20
            valueText.TextType = 21
            Texts.Add(valueText)
        End Sub

        Public Sub SetHammerType()
            Placement = 1
            Rect.Width = 190
            Rect.Height = 22
            Rect.Y = 121
            ' X = 250 follows the 250-wide hammer drop box, so the row again totals 440.
            Rect.X = 250
            Dim labelText, valueText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Hammer type:"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
            fnt = New System.Drawing.Font("Arial", 10.0F)
            valueText = New AdjustableText(fnt)
            valueText.HorizontalAligment = 0
            valueText.X = 100
            valueText.Y = 3
            ' 190 - 100 - 5 = 85, matching the completion date field's width.
            valueText.Width = Rect.Width - valueText.X - 5
            valueText.Height = 20
            ' TextType 25 here and 21 for hammer drop give each hammer field its own code.
            valueText.TextType = 25
            Texts.Add(valueText)
        End Sub

        Public Sub SetSamplerTypes()
            Placement = 1
            Rect.Width = 440
            Rect.Height = 22
            ' 143 = 121 + 22, the fifth row, which ends at 165.
            Rect.Y = 143
            Rect.X = 0
            Dim labelText, valueText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Samplers:"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
            ' An 8 pt font and Y = 1 give the sampler list more room than the 10 pt fields in the
            ' other rows.
            fnt = New System.Drawing.Font("Arial", 8.0F)
            valueText = New AdjustableText(fnt)
            valueText.HorizontalAligment = 0
            valueText.X = 100
            valueText.Y = 1
            valueText.Width = Rect.Width - valueText.X - 5
            valueText.Height = 20
            ' TextType 26 belongs to this header row; the lab table's sampler field uses 31
            ' instead.
            valueText.TextType = 26
            Texts.Add(valueText)
        End Sub

        ''' <summary>
        ''' Sets no Placement. C1 = 1 and C2 = 4 are stored with IsMergingColumns = True for the
        ''' caller to read.
        ''' </summary>
        Public Sub SetSampleColumnMerge()
            Rect.Width = 440
            Rect.Height = 22
            ' Y = 133 is not a multiple of 22 above 55 like the other rows, so this box spans 133
            ' to 155.
            Rect.Y = 133
            Rect.X = 0
            C1 = 1
            C2 = 4
            IsMergingColumns = True
            ' This box holds a caption only, with no value field.
            Dim labelText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "SAMPLES"
            ' The caption sits at X = 15, 10 px further in than the 5 used by captions elsewhere.
            labelText.X = 15
            labelText.Y = 3
            Texts.Add(labelText)
        End Sub

        Public Sub SetLoggedBy()
            Placement = 1
            Rect.Width = 330
            ' Height 66 spans three 22-high rows, from Y = 55 to 121, beside the coordinate, date
            ' and drill method boxes.
            Rect.Height = 66
            Rect.Y = 55
            ' X = 440 lines this box up under the boring name box, which also starts at 440 and is
            ' 330 wide.
            Rect.X = 440
            Dim labelText, valueText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Logged by:"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
            fnt = New System.Drawing.Font("Arial", 10.0F)
            valueText = New AdjustableText(fnt)
            valueText.HorizontalAligment = 0
            valueText.X = 100
            valueText.Y = 3
            ' 330 - 100 - 5 = 225. The value is 20 high at Y = 3, so it uses only the top 23 px of
            ' the 66-high box.
            valueText.Width = Rect.Width - valueText.X - 5
            valueText.Height = 20
            ' TextType 3 is the logger field.
            valueText.TextType = 3
            Texts.Add(valueText)
        End Sub

        ''' <summary>
        ''' HPAGE and WIDTH_PAGE are only read here. The 44-high box at HPAGE - 77 ends at HPAGE -
        ''' 33, the top edge of the project and figure number boxes.
        ''' </summary>
        Public Sub SetCompanyNameBottom(ByRef HPAGE As Integer, ByRef WIDTH_PAGE As Integer)
            Rect.Width = 260
            Rect.Height = 44
            Rect.Y = HPAGE - 77
            ' The box is right-aligned to the page. For WIDTH_PAGE = 770 it spans X 510 to 770.
            Rect.X = WIDTH_PAGE - 260
            ' Each bottom box sets OnPrintVersionOnly to True except SetProjectBottomCenter.
            OnPrintVersionOnly = True
            Dim valueText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 14.0F)
            valueText = New AdjustableText(fnt)
            valueText.HorizontalAligment = 1
            valueText.VerticalAlignment = 1
            valueText.X = 2
            valueText.Y = 2
            ' 260 - 2 - 5 = 253. Height 40 at Y = 2 ends at 42, 2 px inside the 44-high box.
            valueText.Width = Rect.Width - valueText.X - 5
            valueText.Height = 40
            ' TextType 23 is shared with SetCompanyNameBottomLeft; the two company boxes differ
            ' only in size and position.
            valueText.TextType = 23
            Texts.Add(valueText)
        End Sub

        Public Sub SetProjectNumberBottom(ByRef HPAGE As Integer, ByRef WIDTH_PAGE As Integer)
            Rect.Width = 130
            Rect.Height = 33
            ' The box's bottom edge is exactly HPAGE. For HPAGE = 1000 it spans Y 967 to 1000.
            Rect.Y = HPAGE - 33
            ' With WIDTH_PAGE = 770 this box covers X 510 to 640 and the figure box covers 640 to
            ' 770. Together they fill the 260 width of the company box above.
            Rect.X = WIDTH_PAGE - 260
            OnPrintVersionOnly = True
            Dim labelText, valueText As AdjustableText
            ' The caption is 8 pt at Y = 3 and the 12 pt value starts below it at Y = 14, so they
            ' stack rather than sit side by side.
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 8.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Project No:"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
            fnt = New System.Drawing.Font("Arial", 12.0F)
            valueText = New AdjustableText(fnt)
            valueText.HorizontalAligment = 2
            valueText.VerticalAlignment = 1
            valueText.X = 2
            valueText.Y = 14
            ' 130 - 2 - 5 = 123.
            valueText.Width = Rect.Width - valueText.X - 5
            ' 33 - 2 - 14 = 17, leaving 2 px under the value.
            valueText.Height = Rect.Height - 2 - valueText.Y
            ' TextType 13 is the project number, and the figure box uses 28.
            valueText.TextType = 13
            Texts.Add(valueText)
        End Sub

        Public Sub SetFigureNumberBottom(ByRef HPAGE As Integer, ByRef WIDTH_PAGE As Integer)
            Rect.Width = 130
            Rect.Height = 33
            ' Same Y as the project number box, so the two sit side by side in one 33-high strip.
            Rect.Y = HPAGE - 33
            ' Right-aligned to the page edge. For WIDTH_PAGE = 770 this is X = 640.
            Rect.X = WIDTH_PAGE - 130
            OnPrintVersionOnly = True
            Dim labelText, valueText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 8.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Figure:"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
            fnt = New System.Drawing.Font("Arial", 12.0F)
            valueText = New AdjustableText(fnt)
            valueText.HorizontalAligment = 2
            valueText.VerticalAlignment = 1
            valueText.X = 2
            valueText.Y = 14
            ' 130 - 2 - 5 = 123, the same as the project number field.
            valueText.Width = Rect.Width - valueText.X - 5
            ' Derived from Rect.Height, so changing the box height resizes this field while its Y
            ' stays at 14.
            valueText.Height = Rect.Height - 2 - valueText.Y
            valueText.TextType = 28
            Texts.Add(valueText)
        End Sub

        Public Sub SetCompanyNameBottomLeft(ByRef HPAGE As Integer, ByRef WIDTH_PAGE As Integer)
            ' This box is 250 wide and 56 high, while the right-side company box is 260 by 44.
            Rect.Width = 250
            Rect.Height = 56
            ' Y is derived from Rect.Height, so the height must be set first. For HPAGE = 1000 the
            ' box spans Y 944 to 1000.
            Rect.Y = HPAGE - Rect.Height
            Rect.X = 0
            OnPrintVersionOnly = True
            Dim valueText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 14.0F)
            valueText = New AdjustableText(fnt)
            valueText.HorizontalAligment = 1
            valueText.VerticalAlignment = 1
            valueText.X = 2
            valueText.Y = 2
            ' 250 - 2 - 5 = 243.
            valueText.Width = Rect.Width - valueText.X - 5
            valueText.Height = 40
            ' Same TextType 23 as SetCompanyNameBottom, with no caption in either box.
            valueText.TextType = 23
            Texts.Add(valueText)
        End Sub

        ''' <summary>
        ''' Unlike the other bottom boxes, this one does not set OnPrintVersionOnly. At X = 250 it
        ''' starts where the 250-wide bottom-left company box ends, and for a 770 page it ends at
        ''' 510.
        ''' </summary>
        Public Sub SetProjectBottomCenter(ByRef HPAGE As Integer)
            ' This setter takes no page width, so X stays at 250 whatever WIDTH_PAGE the other
            ' bottom boxes receive.
            Rect.Width = 260
            Rect.Height = 56
            Rect.X = 250
            ' As in SetCompanyNameBottomLeft, Y is taken from Rect.Height, so with both heights at
            ' 56 the two boxes share the same top and bottom edges.
            Rect.Y = HPAGE - Rect.Height
            Dim nameText, secondText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F, System.Drawing.FontStyle.Bold)
            nameText = New AdjustableText(fnt)
            nameText.HorizontalAligment = 1
            ' Unlike SetProjectTopLeft there is no caption here, so the fields start at X = 5
            ' instead of 100.
            nameText.X = 5
            nameText.Y = 3
            nameText.Width = Rect.Width - nameText.X - 5
            nameText.Height = 20
            ' TextType 12 and, below, 20 repeat the codes used in SetProjectTopLeft.
            nameText.TextType = 12
            Texts.Add(nameText)
            fnt = New System.Drawing.Font("Arial", 10.0F)
            secondText = New AdjustableText(fnt)
            secondText.HorizontalAligment = 1
            secondText.X = 5
            ' Y = 20 with Height 20 ends at 40 inside the 56-high box.
            secondText.Y = 20
            ' Width uses nameText.X. Both are 5, giving 260 - 5 - 5 = 250.
            secondText.Width = Rect.Width - nameText.X - 5
            secondText.Height = 20
            secondText.TextType = 20
            Texts.Add(secondText)
        End Sub

        Public Sub SetTestDescriptionBottom(ByRef HPAGE As Integer, ByRef WIDTH_PAGE As Integer, ByRef TEXT_VAL As String)
            Rect.Width = 260
            Rect.Height = 23
            ' The 23-high box sits just above the 33-high number boxes. For HPAGE = 1000 it spans
            ' Y 944 to 967, inside the band used by the company box at HPAGE - 77.
            Rect.Y = HPAGE - Rect.Height - 33
            ' Right-aligned like the company box, covering the same X span of WIDTH_PAGE - 260 to
            ' WIDTH_PAGE.
            Rect.X = WIDTH_PAGE - Rect.Width
            OnPrintVersionOnly = True
            Dim valueText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F, System.Drawing.FontStyle.Bold)
            valueText = New AdjustableText(fnt)
            valueText.HorizontalAligment = 1
            valueText.VerticalAlignment = 1
            valueText.X = 2
            valueText.Y = 2
            ' 260 - 2 - 5 = 253, the same width as the company name field above it.
            valueText.Width = Rect.Width - valueText.X - 5
            valueText.Height = 20
            ' No TextType is set; the printed text is whatever TEXT_VAL holds when this runs.
            valueText.Text = TEXT_VAL
            Texts.Add(valueText)
        End Sub

        ''' <summary>
        ''' Lab table columns are 0-320 sample, 320-470 property name, 470-505 and 505-620 initial
        ''' symbol and value, 620-655 and 655-770 final symbol and value. Rows are 22 high at Y = 0,
        ''' 22, 44 and 66.
        ''' </summary>
        Public Sub SetSamplerTypeBottom()
            Rect.Width = 320
            Rect.Height = 22
            ' Lab table cells use small absolute Y values from 0 to 66, unlike the bottom boxes,
            ' which are measured from HPAGE.
            Rect.Y = 0
            Rect.X = 0
            Dim labelText, valueText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Sampler type:"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
            fnt = New System.Drawing.Font("Arial", 8.0F)
            valueText = New AdjustableText(fnt)
            valueText.HorizontalAligment = 0
            ' The value starts at X = 120 instead of the 100 used in the header grid.
            valueText.X = 120
            valueText.Y = 1
            ' 320 - 120 - 5 = 195.
            valueText.Width = Rect.Width - valueText.X - 5
            valueText.Height = 20
            ' TextType 31 with TextSubType 0 is a different pair from the TextType 30 and
            ' TextSubType 0 diameter field, so the subtype counts only together with the type.
            valueText.TextType = 31
            valueText.TextSubType = 0
            Texts.Add(valueText)
        End Sub

        ''' <summary>
        ''' Covers the property name column, X 320 to 470.
        ''' </summary>
        Public Sub SetConditionHeader()
            Rect.Width = 150
            Rect.Height = 22
            Rect.Y = 0
            ' X = 320 is where the 320-wide sampler type box ends.
            Rect.X = 320
            Dim labelText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Condition"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
        End Sub

        ''' <summary>
        ''' X 470 to 620 covers both the initial symbol and value columns. After Test covers 620 to
        ''' 770 the same way.
        ''' </summary>
        Public Sub SetBeforeTestHeader()
            Rect.Width = 150
            Rect.Height = 22
            Rect.Y = 0
            ' 470 = 320 + 150, directly after the condition header.
            Rect.X = 470
            Dim labelText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Before Test"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
        End Sub

        Public Sub SetAfterTestHeader()
            Rect.Width = 150
            Rect.Height = 22
            Rect.Y = 0
            ' 620 + 150 = 770, so the table's right edge matches the header grid's width.
            Rect.X = 620
            Dim labelText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "After Test"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
        End Sub

        Public Sub SetSampleDiameter()
            ' Two 160-wide boxes, diameter and height, together fill the 320-wide sample column in
            ' the second row.
            Rect.Width = 160
            Rect.Height = 22
            Rect.Y = 22
            Rect.X = 0
            Dim labelText, valueText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Diameter"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
            fnt = New System.Drawing.Font("Arial", 10.0F)
            valueText = New AdjustableText(fnt)
            valueText.Text = ""
            ' Text is empty and no Width or Height is set. Only TextSubType separates this field
            ' from the other TextType 30 fields.
            valueText.TextType = 30
            valueText.TextSubType = 0
            ' The value sits at X = 120 with no Width, so how far it extends is not bounded by the
            ' box here.
            valueText.X = 120
            valueText.Y = 3
            Texts.Add(valueText)
        End Sub

        Public Sub SetSampleHeight()
            Rect.Width = 160
            Rect.Height = 22
            Rect.Y = 22
            ' X = 160 places this box right after the 160-wide diameter box.
            Rect.X = 160
            Dim labelText, valueText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Height"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
            fnt = New System.Drawing.Font("Arial", 10.0F)
            valueText = New AdjustableText(fnt)
            valueText.Text = ""
            valueText.TextType = 30
            ' Same TextType as the diameter field; only TextSubType 1 tells them apart.
            valueText.TextSubType = 1
            valueText.X = 120
            valueText.Y = 3
            Texts.Add(valueText)
        End Sub

        Public Sub SetWaterContent()
            Rect.Width = 150
            Rect.Height = 22
            Rect.Y = 22
            ' The property name column starts at 320, the same as the condition header above it.
            Rect.X = 320
            Dim labelText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Water Content"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
        End Sub

        Public Sub SetWaterContentSymbol()
            ' The symbol box is 35 wide, so it spans 470 to 505, followed by the 115-wide value
            ' box to 620.
            Rect.Width = 35
            Rect.Height = 22
            Rect.Y = 22
            Rect.X = 470
            Dim symbolText, subscriptText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            symbolText = New AdjustableText(fnt)
            ' The symbol and its subscript are two separate texts in different font sizes rather
            ' than one string.
            symbolText.Text = "w"
            symbolText.X = 5
            symbolText.Y = 3
            Texts.Add(symbolText)
            fnt = New System.Drawing.Font("Arial", 6.0F)
            subscriptText = New AdjustableText(fnt)
            subscriptText.Text = "o"
            ' The subscript is 13 px right of the symbol and 9 px lower, in 6 pt instead of 10 pt.
            ' Every symbol in the table uses these same offsets.
            subscriptText.X = 18
            subscriptText.Y = 12
            Texts.Add(subscriptText)
        End Sub

        Public Sub SetWaterContentTestValue()
            ' 505 + 115 = 620, where the After Test columns begin.
            Rect.Width = 115
            Rect.Height = 22
            Rect.Y = 22
            Rect.X = 505
            Dim valueText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            valueText = New AdjustableText(fnt)
            valueText.TextType = 30
            ' The initial water content uses TextSubType 2 and the final one uses 7. Swapping them
            ' swaps the Before and After Test columns.
            valueText.TextSubType = 2
            ' No Width or Height is set, unlike the pressure value fields, which get explicit
            ' sizes.
            valueText.X = 5
            valueText.Y = 3
            Texts.Add(valueText)
        End Sub

        Public Sub SetWaterContentSymbolFinal()
            Rect.Width = 35
            Rect.Height = 22
            Rect.Y = 22
            ' 620 is the After Test column start; the cell layout matches SetWaterContentSymbol
            ' with only X and the subscript changed.
            Rect.X = 620
            Dim symbolText, subscriptText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            symbolText = New AdjustableText(fnt)
            symbolText.Text = "w"
            symbolText.X = 5
            symbolText.Y = 3
            Texts.Add(symbolText)
            fnt = New System.Drawing.Font("Arial", 6.0F)
            subscriptText = New AdjustableText(fnt)
            ' The subscript "f" here and "o" in the initial cell are the only text difference
            ' between the two symbol cells.
            subscriptText.Text = "f"
            subscriptText.X = 18
            subscriptText.Y = 12
            Texts.Add(subscriptText)
        End Sub

        Public Sub SetWaterContentTestValueFinal()
            Rect.Width = 115
            Rect.Height = 22
            Rect.Y = 22
            ' 655 = 620 + 35, after the final symbol cell.
            Rect.X = 655
            Dim valueText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            valueText = New AdjustableText(fnt)
            valueText.TextType = 30
            valueText.TextSubType = 7
            valueText.X = 5
            valueText.Y = 3
            Texts.Add(valueText)
        End Sub

        ''' <summary>
        ''' The value box at X 200-275 is right-aligned, so numbers end next to the unit at 280-317,
        ''' leaving 3 px to the 320 box edge. Unit TextType 32 is shared with the preconsolidation
        ''' row.
        ''' </summary>
        Public Sub SetConsolidationOverburdenPress()
            Rect.Width = 320
            Rect.Height = 22
            ' 44 is the third row of the lab table.
            Rect.Y = 44
            Rect.X = 0
            Dim labelText, symbolText, subscriptText, valueText, unitText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Overburden pressure:"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
            fnt = New System.Drawing.Font("Arial", 10.0F)
            symbolText = New AdjustableText(fnt)
            symbolText.Text = "p"
            ' The label takes X 5 to about 140, so the symbol follows it at 140.
            symbolText.X = 140
            symbolText.Y = 3
            Texts.Add(symbolText)
            fnt = New System.Drawing.Font("Arial", 6.0F)
            subscriptText = New AdjustableText(fnt)
            subscriptText.Text = "o"
            ' Here the subscript is 10 px right of the symbol, while the 35-wide symbol cells use
            ' 13.
            subscriptText.X = 150
            subscriptText.Y = 12
            Texts.Add(subscriptText)
            fnt = New System.Drawing.Font("Arial", 10.0F)
            valueText = New AdjustableText(fnt)
            ' The value box starts at 200 whatever the label length, so the pressure values in
            ' both rows line up.
            valueText.X = 200
            valueText.Y = 3
            valueText.Width = 75
            valueText.Height = 18
            valueText.HorizontalAligment = 2
            valueText.TextType = 30
            ' Overburden uses TextSubType 12 and preconsolidation uses 13, both with TextType 30.
            valueText.TextSubType = 12
            Texts.Add(valueText)
            fnt = New System.Drawing.Font("Arial", 10.0F)
            unitText = New AdjustableText(fnt)
            unitText.X = 280
            unitText.Y = 3
            unitText.Width = 37
            unitText.Height = 18
            ' The unit text gets no literal Text; only TextType 32 identifies it.
            unitText.TextType = 32
            unitText.HorizontalAligment = 2
            Texts.Add(unitText)
        End Sub

        Public Sub SetVoidRatioConsolidation()
            Rect.Width = 150
            Rect.Height = 22
            Rect.Y = 44
            ' Same column as the condition and water content cells, one row lower.
            Rect.X = 320
            Dim labelText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Void Ratio"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
        End Sub

        Public Sub SetVoidRatioInitialSymbol()
            Rect.Width = 35
            Rect.Height = 22
            Rect.Y = 44
            Rect.X = 470
            Dim symbolText, subscriptText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            symbolText = New AdjustableText(fnt)
            ' "e" with subscript "o" or "f" follows the same two-text pattern as the water content
            ' symbols.
            symbolText.Text = "e"
            symbolText.X = 5
            symbolText.Y = 3
            Texts.Add(symbolText)
            fnt = New System.Drawing.Font("Arial", 6.0F)
            subscriptText = New AdjustableText(fnt)
            subscriptText.Text = "o"
            subscriptText.X = 18
            subscriptText.Y = 12
            Texts.Add(subscriptText)
        End Sub

        Public Sub SeVoidRatioInitialConsolidationTestValue()
            Rect.Width = 115
            Rect.Height = 22
            Rect.Y = 44
            Rect.X = 505
            Dim valueText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            valueText = New AdjustableText(fnt)
            valueText.TextType = 30
            ' Void ratio uses TextSubType 3 initially and 8 finally; water content uses 2 and 7,
            ' so in both rows the final subtype is the initial one plus 5.
            valueText.TextSubType = 3
            valueText.X = 5
            valueText.Y = 3
            Texts.Add(valueText)
        End Sub

        Public Sub SetVoidRatioConsolidationSymbolFinal()
            Rect.Width = 35
            Rect.Height = 22
            Rect.Y = 44
            ' Same X as the other final symbol cells, one row lower.
            Rect.X = 620
            Dim symbolText, subscriptText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            symbolText = New AdjustableText(fnt)
            symbolText.Text = "e"
            symbolText.X = 5
            symbolText.Y = 3
            Texts.Add(symbolText)
            fnt = New System.Drawing.Font("Arial", 6.0F)
            subscriptText = New AdjustableText(fnt)
            subscriptText.Text = "f"
            subscriptText.X = 18
            subscriptText.Y = 12
            Texts.Add(subscriptText)
        End Sub

        Public Sub SetVoidRationConsolidationValueFinal()
            Rect.Width = 115
            Rect.Height = 22
            Rect.Y = 44
            Rect.X = 655
            Dim valueText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            valueText = New AdjustableText(fnt)
            valueText.TextType = 30
            ' TextSubType 8 pairs with the initial void ratio's 3.
            valueText.TextSubType = 8
            valueText.X = 5
            valueText.Y = 3
            Texts.Add(valueText)
        End Sub

        Public Sub SetPreConsolidationPressure()
            Rect.Width = 320
            Rect.Height = 22
            ' 66 is the fourth and last table row, ending at 88.
            Rect.Y = 66
            Rect.X = 0
            Dim labelText, symbolText, subscriptText, valueText, unitText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Preconsolidation pressure:"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
            fnt = New System.Drawing.Font("Arial", 10.0F)
            symbolText = New AdjustableText(fnt)
            symbolText.Text = "p"
            ' The longer label pushes p to X = 180, so the subscript at 190 sits 10 px from the
            ' value box at 200.
            symbolText.X = 180
            symbolText.Y = 3
            Texts.Add(symbolText)
            fnt = New System.Drawing.Font("Arial", 6.0F)
            subscriptText = New AdjustableText(fnt)
            ' The subscript "c" sits at Y = 12 like the "o" in the overburden row.
            subscriptText.Text = "c"
            subscriptText.X = 190
            subscriptText.Y = 12
            Texts.Add(subscriptText)
            fnt = New System.Drawing.Font("Arial", 10.0F)
            valueText = New AdjustableText(fnt)
            valueText.X = 200
            valueText.Y = 3
            valueText.Width = 75
            valueText.Height = 18
            valueText.HorizontalAligment = 2
            valueText.TextType = 30
            ' TextSubType 13 follows the overburden row's 12.
            valueText.TextSubType = 13
            Texts.Add(valueText)
            fnt = New System.Drawing.Font("Arial", 10.0F)
            unitText = New AdjustableText(fnt)
            unitText.X = 280
            unitText.Y = 3
            unitText.Width = 37
            unitText.Height = 18
            ' Same TextType 32 and geometry as the overburden unit, so the units in both rows line
            ' up at X 280 to 317.
            unitText.TextType = 32
            unitText.HorizontalAligment = 2
            Texts.Add(unitText)
        End Sub

        Public Sub SetSaturationRatioConsolidation()
            Rect.Width = 150
            Rect.Height = 22
            Rect.Y = 66
            ' This completes the property name column: condition, water content, void ratio and
            ' saturation, at 22 px steps.
            Rect.X = 320
            Dim labelText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            labelText = New AdjustableText(fnt)
            labelText.Text = "Saturation"
            labelText.X = 5
            labelText.Y = 3
            Texts.Add(labelText)
        End Sub

        Public Sub SetSaturationRatioInitialSymbol()
            Rect.Width = 35
            Rect.Height = 22
            Rect.Y = 66
            Rect.X = 470
            Dim symbolText, subscriptText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            symbolText = New AdjustableText(fnt)
            ' Capital "S" with subscript "o", following the initial symbol cell layout at X 470.
            symbolText.Text = "S"
            symbolText.X = 5
            symbolText.Y = 3
            Texts.Add(symbolText)
            fnt = New System.Drawing.Font("Arial", 6.0F)
            subscriptText = New AdjustableText(fnt)
            subscriptText.Text = "o"
            subscriptText.X = 18
            subscriptText.Y = 12
            Texts.Add(subscriptText)
        End Sub

        Public Sub SeSaturationRatioInitialConsolidationTestValue()
            Rect.Width = 115
            Rect.Height = 22
            Rect.Y = 66
            Rect.X = 505
            Dim valueText, unitText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            valueText = New AdjustableText(fnt)
            valueText.TextType = 30
            ' Saturation uses TextSubType 6 for the initial value.
            valueText.TextSubType = 6
            valueText.X = 5
            valueText.Y = 3
            Texts.Add(valueText)
            fnt = New System.Drawing.Font("Arial", 10.0F)
            unitText = New AdjustableText(fnt)
            ' The fixed % sits at X = 100 inside the 115-wide box, leaving the value before it
            ' about 95 px.
            unitText.X = 100
            unitText.Y = 3
            ' The unit is literal text here, while the pressure rows take their unit from TextType
            ' 32.
            unitText.Text = "%"
            Texts.Add(unitText)
        End Sub

        Public Sub SetSaturationRatioConsolidationSymbolFinal()
            Rect.Width = 35
            Rect.Height = 22
            Rect.Y = 66
            ' The final saturation symbol cell sits at 620 to 655, like the other final symbols.
            Rect.X = 620
            Dim symbolText, subscriptText As AdjustableText
            Dim fnt As System.Drawing.Font = New System.Drawing.Font("Arial", 10.0F)
            symbolText = New AdjustableText(fnt)
            symbolText.Text = "S"
            symbolText.X = 5
            symbolText.Y = 3
            Texts.Add(symbolText)
            fnt = New System.Drawing.Font("Arial", 6.0F)
            subscriptText = New AdjustableText(fnt)
            ' Subscript "f" marks this as the final value's symbol, matching the water content and
            ' void ratio final cells.
            subscriptText.Text = "f"
            subscriptText.X = 18
            subscriptText.Y = 12
            Texts.Add(subscriptText)
        End Sub

    End Class

End Module
