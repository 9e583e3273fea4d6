' Builds the fixed header cells of a lab-report log template and keeps them in step with the XML
' that stores a template. Each Set method sizes and places one HeaderBox on a grid of 22-high rows
' at Y 0, 22, 44, 66, 88, 110 and 132, whose cells end at X 770. It then appends AdjustableText
' items: literal labels, 6-point subscripts, and items with no literal text but type tags that
' mark which value or unit belongs there. The Set methods append to Texts and never clear it, so
' calling one twice stacks duplicate items. WriteToXML and ReadXML round-trip the box, while Move,
' Rescale and CLone change or copy a finished box.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports Newtonsoft.Json
Imports System.Text.Json


Partial Module MOD_BoreholeLogTemplate
    Partial Public Class HeaderBox
        ''' <summary>
        ''' Last cell of the Y 66 row: X 655 plus width 115 ends at 770, the same right edge used by
        ''' the other rows.
        ''' </summary>
        Public Sub SetSatirationRationConsolidationValueFinal()
            Me.Rect.Width = 115
            Me.Rect.Height = 22
            Me.Rect.Y = 66
            Me.Rect.X = 655
            ' Has no literal Text, Width or alignment; only its LabReport type and subtype tags
            ' say which value belongs here. The "%" label then sits at X 100 within the 115-wide
            ' box.
            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.TextType = ConsoleEnums.ItemObjType.LabReport
            Txt.TextSubType = ConsoleEnums.LabReport.Cons_SaturationRatio_Final
            Txt.X = 5
            Txt.Y = 3
            Me.Texts.Add(Txt)
            Dim Txt2 As New AdjustableText(New Font("Arial", 10))
            Txt2.X = 100
            Txt2.Y = 3
            Txt2.Text = "%"
            Me.Texts.Add(Txt2)
        End Sub
        ''' <summary>
        ''' Left cell of the Y 88 row. It runs 320 wide, and the dry-density boxes continue from X
        ''' 320: 320, 470, 505, 620 and 655, ending at 655 + 115 = 770.
        ''' </summary>
        Public Sub SetCompressionRatioConsolidation()
            Me.Rect.Width = 320
            Me.Rect.Height = 22
            Me.Rect.Y = 88
            Me.Rect.X = 0

            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.Text = "Compression Ratio:"
            Txt.X = 5
            Txt.Y = 3
            Me.Texts.Add(Txt)

            Dim Txt2 As New AdjustableText(New Font("Arial", 10))
            Txt2.Text = "C"
            Txt2.X = 180
            Txt2.Y = 3
            Me.Texts.Add(Txt2)

            ' Six-point text at Y 12, 9 lower than the 10-point items at Y 3, and 10 to the right
            ' of the "C" at X 180, so it reads as a subscript of that letter.
            Dim Txt3 As New AdjustableText(New Font("Arial", 6))
            Txt3.Text = GREEK_epsilon & "c"
            Txt3.X = 190
            Txt3.Y = 12
            Me.Texts.Add(Txt3)

            ' Right-aligned value field spanning X 200 to 275 inside the 320-wide box, so the
            ' number's last digit stays at a fixed edge whatever its length.
            Dim Txt4 As New AdjustableText(New Font("Arial", 10))
            Txt4.X = 200
            Txt4.Y = 3
            Txt4.Width = 75
            Txt4.Height = 18
            Txt4.HorizontalAligment = ConsoleEnums.HorizontalAligment.Right
            Txt4.TextType = ConsoleEnums.ItemObjType.LabReport
            Txt4.TextSubType = ConsoleEnums.LabReport.Cons_ComprresionRatio
            Me.Texts.Add(Txt4)
        End Sub
        ''' <summary>
        ''' Carries only the label. The symbol and value are separate boxes built by the next two
        ''' methods at X 470 and X 505, so all three must be placed for the cell to read as one
        ''' field.
        ''' </summary>
        Public Sub SetInitialDryDensityConsolidation()
            Me.Rect.Width = 150
            Me.Rect.Height = 22
            Me.Rect.Y = 88
            Me.Rect.X = 320

            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.Text = "Dry density"
            Txt.X = 5
            Txt.Y = 3
            Me.Texts.Add(Txt)

        End Sub
        Public Sub SetInitialDryDensitySymbol()
            Me.Rect.Width = 35
            Me.Rect.Height = 22
            Me.Rect.Y = 88
            Me.Rect.X = 470

            ' The 10-point symbol at X 5 with a 6-point suffix at X 18, Y 12 forms a subscripted
            ' symbol inside a 35-wide box.
            Dim Txt2 As New AdjustableText(New Font("Arial", 10))
            Txt2.Text = GREEK_GAMMA
            Txt2.X = 5
            Txt2.Y = 3
            Me.Texts.Add(Txt2)

            Dim Txt3 As New AdjustableText(New Font("Arial", 6))
            Txt3.Text = "d.o"
            Txt3.X = 18
            Txt3.Y = 12
            Me.Texts.Add(Txt3)

        End Sub
        Public Sub SetInitialDryDensityConsolidationTestValue()
            Me.Rect.Width = 115
            Me.Rect.Height = 22
            Me.Rect.Y = 88
            Me.Rect.X = 505

            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.TextType = ConsoleEnums.ItemObjType.LabReport
            Txt.TextSubType = ConsoleEnums.LabReport.CONS_InitialDryDensity
            Txt.X = 5
            Txt.Y = 3
            Me.Texts.Add(Txt)


            ' Unit item with no literal text; its DensityUnit type alone identifies it, placed at
            ' X 100 after the value.
            Dim Txt2 As New AdjustableText(New Font("Arial", 10))
            Txt2.X = 100
            Txt2.Y = 3
            Txt2.TextType = ConsoleEnums.ItemObjType.DensityUnit
            Me.Texts.Add(Txt2)

        End Sub
        ''' <summary>
        ''' Mirrors SetInitialDryDensitySymbol with the suffix "d.f", sitting at X 620 just before
        ''' the final-value box at X 655.
        ''' </summary>
        Public Sub SetFinalDensityConsolidationSymbolFinal()
            Me.Rect.Width = 35
            Me.Rect.Height = 22
            Me.Rect.Y = 88
            Me.Rect.X = 620

            Dim Txt2 As New AdjustableText(New Font("Arial", 10))
            Txt2.Text = GREEK_GAMMA
            Txt2.X = 5
            Txt2.Y = 3
            Me.Texts.Add(Txt2)

            Dim Txt3 As New AdjustableText(New Font("Arial", 6))
            Txt3.Text = "d.f"
            Txt3.X = 18
            Txt3.Y = 12
            Me.Texts.Add(Txt3)

        End Sub
        ''' <summary>
        ''' Mirrors SetInitialDryDensityConsolidationTestValue one step to the right, tagged
        ''' CONS_FinalDryDensity, and ends the Y 88 row at 770.
        ''' </summary>
        Public Sub SetFinalDryDensityConsolidationValueFinal()
            Me.Rect.Width = 115
            Me.Rect.Height = 22
            Me.Rect.Y = 88
            Me.Rect.X = 655

            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.TextType = ConsoleEnums.ItemObjType.LabReport
            Txt.TextSubType = ConsoleEnums.LabReport.CONS_FinalDryDensity
            Txt.X = 5
            Txt.Y = 3
            Me.Texts.Add(Txt)


            Dim Txt2 As New AdjustableText(New Font("Arial", 10))
            Txt2.X = 100
            Txt2.Y = 3
            Txt2.TextType = ConsoleEnums.ItemObjType.DensityUnit
            Me.Texts.Add(Txt2)

        End Sub

        ''' <summary>
        ''' Same layout as SetCompressionRatioConsolidation, moved down one row to Y 110, with the
        ''' subscript "r" and the Cons_ReComprresionRatio tag.
        ''' </summary>
        Public Sub SetReCompressionRatioConsolidation()
            Me.Rect.Width = 320
            Me.Rect.Height = 22
            Me.Rect.Y = 110
            Me.Rect.X = 0

            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.Text = "Recompression Ratio:"
            Txt.X = 5
            Txt.Y = 3
            Me.Texts.Add(Txt)

            Dim Txt2 As New AdjustableText(New Font("Arial", 10))
            Txt2.Text = "C"
            Txt2.X = 180
            Txt2.Y = 3
            Me.Texts.Add(Txt2)

            Dim Txt3 As New AdjustableText(New Font("Arial", 6))
            Txt3.Text = "r"
            Txt3.X = 190
            Txt3.Y = 12
            Me.Texts.Add(Txt3)

            Dim Txt4 As New AdjustableText(New Font("Arial", 10))
            Txt4.X = 200
            Txt4.Y = 3
            Txt4.Width = 75
            Txt4.Height = 18
            Txt4.HorizontalAligment = ConsoleEnums.HorizontalAligment.Right
            Txt4.TextType = ConsoleEnums.ItemObjType.LabReport
            Txt4.TextSubType = ConsoleEnums.LabReport.Cons_ReComprresionRatio
            Me.Texts.Add(Txt4)

        End Sub
        ''' <summary>
        ''' The Y 110 row continues from X 320 in 115-wide cells: LL at 320, PL at 435, PI at 550,
        ''' then the 105-wide specific-gravity cell at 665, ending at 770.
        ''' </summary>
        Public Sub SetLLSampleBottom()
            Me.Rect.Width = 115
            Me.Rect.Height = 22
            Me.Rect.Y = 110
            Me.Rect.X = 320
            Dim Txt1 As New AdjustableText(New Font("Arial", 10))
            Txt1.Text = "LL"
            Txt1.X = 5
            Txt1.Y = 3
            Me.Texts.Add(Txt1)

            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.X = 50
            Txt.Y = 3
            ' Width is derived from the box so the field stops 5 short of its right edge: 115 - 50
            ' - 5 = 60, spanning X 50 to 110. Rect.Width must be set before this line.
            Txt.Width = Me.Rect.Width - Txt.X - 5
            Txt.Height = 18
            Txt.HorizontalAligment = ConsoleEnums.HorizontalAligment.Centre
            Txt.TextType = ConsoleEnums.ItemObjType.BoringObject
            Txt.TextSubType = ConsoleEnums.BoringObjectType.test_sample
            Txt.ColumnSubItemType = ConsoleEnums.SampleColumn.LL
            Me.Texts.Add(Txt)
        End Sub
        Public Sub SetPLSampleBottom()
            Me.Rect.Width = 115
            Me.Rect.Height = 22
            Me.Rect.Y = 110
            Me.Rect.X = 435
            Dim Txt1 As New AdjustableText(New Font("Arial", 10))
            Txt1.Text = "PL"
            Txt1.X = 5
            Txt1.Y = 3
            Me.Texts.Add(Txt1)

            ' Same span as the LL field, but HorizontalAligment is not set here, so this field
            ' keeps AdjustableText's default alignment.
            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.X = 50
            Txt.Y = 3
            Txt.Width = Me.Rect.Width - Txt.X - 5
            Txt.Height = 18
            Txt.TextType = ConsoleEnums.ItemObjType.BoringObject
            Txt.TextSubType = ConsoleEnums.BoringObjectType.test_sample
            Txt.ColumnSubItemType = ConsoleEnums.SampleColumn.PL
            Me.Texts.Add(Txt)
        End Sub
        Public Sub SetPISampleBottom()
            Me.Rect.Width = 115
            Me.Rect.Height = 22
            Me.Rect.Y = 110
            Me.Rect.X = 550
            Dim Txt1 As New AdjustableText(New Font("Arial", 10))
            Txt1.Text = "PI"
            Txt1.X = 5
            Txt1.Y = 3
            Me.Texts.Add(Txt1)

            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.X = 50
            Txt.Y = 3
            Txt.Width = Me.Rect.Width - Txt.X - 5
            Txt.Height = 18
            Txt.HorizontalAligment = ConsoleEnums.HorizontalAligment.Centre
            Txt.TextType = ConsoleEnums.ItemObjType.BoringObject
            Txt.TextSubType = ConsoleEnums.BoringObjectType.test_sample
            Txt.ColumnSubItemType = ConsoleEnums.SampleColumn.PI
            Me.Texts.Add(Txt)
        End Sub
        ''' <summary>
        ''' Narrower closing cell of the Y 110 row; the "s" at X 15, Y 12 is a subscript to the "G"
        ''' at X 5.
        ''' </summary>
        Public Sub SetSpecificGravity()
            Me.Rect.Width = 105
            Me.Rect.Height = 22
            Me.Rect.Y = 110
            Me.Rect.X = 665

            Dim Txt1 As New AdjustableText(New Font("Arial", 10))
            Txt1.Text = "G"
            Txt1.X = 5
            Txt1.Y = 3
            Me.Texts.Add(Txt1)

            Dim Txt13 As New AdjustableText(New Font("Arial", 6))
            Txt13.Text = "s"
            Txt13.X = 15
            Txt13.Y = 12
            Me.Texts.Add(Txt13)

            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.X = 50
            Txt.Y = 3
            ' With the box 105 wide: 105 - 50 - 5 = 50, so the right-aligned value spans X 50 to
            ' 100.
            Txt.Width = Me.Rect.Width - Txt.X - 5
            Txt.Height = 18
            Txt.HorizontalAligment = ConsoleEnums.HorizontalAligment.Right
            Txt.TextType = ConsoleEnums.ItemObjType.LabReport
            Txt.TextSubType = ConsoleEnums.LabReport.SpecificGravity
            Me.Texts.Add(Txt)
        End Sub
        ''' <summary>
        ''' Left cell of the bottom row at Y 132. The value field is a fixed 75 wide at X 120, so it
        ''' spans X 120 to 195 regardless of the box's 470 width.
        ''' </summary>
        Public Sub SetMaterialDescriptionBottom()
            Me.Rect.Width = 470
            Me.Rect.Height = 22
            Me.Rect.Y = 132
            Me.Rect.X = 0
            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.Text = "Description:"
            Txt.X = 5
            Txt.Y = 3
            Me.Texts.Add(Txt)
            Dim Txt2 As New AdjustableText(New Font("Arial", 10))
            Txt2.X = 120
            Txt2.Y = 3
            Txt2.Width = 75
            Txt2.Height = 18
            Txt2.HorizontalAligment = ConsoleEnums.HorizontalAligment.Right
            Txt2.TextType = ConsoleEnums.ItemObjType.BoringObject
            Txt2.TextSubType = ConsoleEnums.BoringObjectType.sample
            Txt2.ColumnSubItemType = ConsoleEnums.SampleColumn.Description
            Me.Texts.Add(Txt2)

        End Sub
        ''' <summary>
        ''' Middle cell of the bottom row, from X 470 to 620; the centred name field spans 150 - 70
        ''' - 5 = 75, from X 70 to 145.
        ''' </summary>
        Public Sub SetBoringNameBottom()
            Me.Rect.Width = 150
            Me.Rect.Height = 22
            Me.Rect.X = 470
            Me.Rect.Y = 132
            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.Text = "Source:"
            Txt.X = 5
            Txt.Y = 3
            Me.Texts.Add(Txt)
            Dim Txt2 As New AdjustableText(New Font("Arial", 10))
            Txt2.HorizontalAligment = ConsoleEnums.HorizontalAligment.Centre
            Txt2.X = 70
            Txt2.Y = 3
            Txt2.Width = Me.Rect.Width - Txt2.X - 5
            Txt2.Height = 20
            Txt2.TextType = ConsoleEnums.ItemObjType.BoringName
            Me.Texts.Add(Txt2)
        End Sub
        ''' <summary>
        ''' Closing cell of the bottom row, from X 620 to 770. It splits its space between a
        ''' right-aligned depth value and a separate unit item.
        ''' </summary>
        Public Sub SetGeotechTestDepthBottom()
            Me.Rect.Width = 150
            Me.Rect.Height = 22
            Me.Rect.X = 620
            Me.Rect.Y = 132
            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.Text = "Depth:"
            Txt.X = 5
            Txt.Y = 3
            Me.Texts.Add(Txt)

            Dim Txt2 As New AdjustableText(New Font("Arial", 10))
            Txt2.HorizontalAligment = ConsoleEnums.HorizontalAligment.Right
            Txt2.X = 70
            Txt2.Y = 3
            ' Leaves 25 on the right instead of 5: 150 - 70 - 25 = 55, so the value ends at X 125,
            ' just before the unit item at 127.
            Txt2.Width = Me.Rect.Width - Txt2.X - 25
            Txt2.Height = 20
            Txt2.TextType = ConsoleEnums.ItemObjType.SampleDepth
            Me.Texts.Add(Txt2)
            Dim Txt3 As New AdjustableText(New Font("Arial", 10))

            Txt3.HorizontalAligment = ConsoleEnums.HorizontalAligment.Left
            Txt3.X = 127
            Txt3.Y = 3
            ' The unit takes the rest of the box less 3: 150 - 127 - 3 = 20, spanning X 127 to
            ' 147.
            Txt3.Width = Me.Rect.Width - Txt3.X - 3
            Txt3.Height = 20
            Txt3.TextType = ConsoleEnums.ItemObjType.DepthUnit
            Me.Texts.Add(Txt3)
        End Sub

        ''' <summary>
        ''' Starts a separate arrangement whose left column holds 160-wide half cells at Y 22 and
        ''' 320-wide cells at Y 44 and 66. The right column uses X 320 and width 450, which also
        ''' ends at 770.
        ''' </summary>
        Public Sub SetTriaxialSampleDiameter()
            Me.Rect.Width = 160
            Me.Rect.Height = 22
            Me.Rect.Y = 22
            Me.Rect.X = 0

            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.Text = "Diameter"
            Txt.X = 5
            Txt.Y = 3
            Me.Texts.Add(Txt)
            ' Text is set to an empty string explicitly, and the LabReport tags identify the
            ' value. No Width is given, so the item is positioned only by X 120.
            Dim Txt1 As New AdjustableText(New Font("Arial", 10))
            Txt1.Text = ""
            Txt1.TextType = ConsoleEnums.ItemObjType.LabReport
            Txt1.TextSubType = ConsoleEnums.LabReport.SampleDiameter
            Txt1.X = 120
            Txt1.Y = 3
            Me.Texts.Add(Txt1)
        End Sub
        ''' <summary>
        ''' Right half of the Y 22 left-column row, from X 160 to 320, with the same label-at-5,
        ''' value-at-120 layout as the diameter box.
        ''' </summary>
        Public Sub SetTriaxialSampleHeight()

            Me.Rect.Width = 160
            Me.Rect.Height = 22
            Me.Rect.Y = 22
            Me.Rect.X = 160

            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.Text = "Height"
            Txt.X = 5
            Txt.Y = 3
            Me.Texts.Add(Txt)
            Dim Txt1 As New AdjustableText(New Font("Arial", 10))
            Txt1.Text = ""
            Txt1.TextType = ConsoleEnums.ItemObjType.LabReport
            Txt1.TextSubType = ConsoleEnums.LabReport.SampleDiameter
            Txt1.X = 120
            Txt1.Y = 3
            Me.Texts.Add(Txt1)

        End Sub
        ''' <summary>
        ''' Full 320-wide left cell at Y 44. The right-aligned value spans X 120 to 280, and the
        ''' literal "%" follows at 290.
        ''' </summary>
        Public Sub SetWaterContentGeotest()

            Me.Rect.Width = 320
            Me.Rect.Height = 22
            Me.Rect.Y = 44
            Me.Rect.X = 0

            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.Text = "Water Content"
            Txt.X = 5
            Txt.Y = 3
            Me.Texts.Add(Txt)
            Dim Txt2 As New AdjustableText(New Font("Arial", 10))
            Txt2.TextType = ConsoleEnums.ItemObjType.FdnDesignInpForceStab
            Txt2.TextSubType = ConsoleEnums.SubIDFdnDesignInpForceStab.WaterLevel
            Txt2.X = 120
            Txt2.Height = 18
            Txt2.Y = 3
            Txt2.Width = 160
            Txt2.HorizontalAligment = ConsoleEnums.HorizontalAligment.Right
            Me.Texts.Add(Txt2)
            Dim Txt3 As New AdjustableText(New Font("Arial", 10))
            Txt3.Text = "%"
            Txt3.X = 290
            Txt3.Y = 3
            Me.Texts.Add(Txt3)
        End Sub
        ''' <summary>
        ''' Same layout as SetWaterContentGeotest at Y 66, but the trailing item is a
        ''' DensityUnit-typed unit rather than a literal "%".
        ''' </summary>
        Public Sub SetDryDensityGeotestBottomLeft()
            Me.Rect.Width = 320
            Me.Rect.Height = 22
            Me.Rect.Y = 66
            Me.Rect.X = 0

            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.Text = "Dry Density"
            Txt.X = 5
            Txt.Y = 3
            Me.Texts.Add(Txt)
            Dim Txt2 As New AdjustableText(New Font("Arial", 10))
            Txt2.TextType = ConsoleEnums.ItemObjType.FdnDesignInpForceStab
            Txt2.TextSubType = ConsoleEnums.SubIDFdnDesignInpForceStab.GroundUnitWeight
            Txt2.X = 120
            Txt2.Height = 18
            Txt2.Y = 3
            Txt2.Width = 160
            Txt2.HorizontalAligment = ConsoleEnums.HorizontalAligment.Right
            Me.Texts.Add(Txt2)
            Dim Txt3 As New AdjustableText(New Font("Arial", 10))
            Txt3.TextType = ConsoleEnums.ItemObjType.DensityUnit
            Txt3.X = 290
            Txt3.Y = 3
            Me.Texts.Add(Txt3)

        End Sub
        ''' <summary>
        ''' First of the right-column cells at Y 0, 22, 44 and 88. Each has its label at X 5 and a
        ''' right-aligned value from X 160 to 380, with the unit item at X 400.
        ''' </summary>
        Public Sub SetShearStrengthGeotestBottomRight()
            Me.Rect.Width = 450
            Me.Rect.Height = 22
            Me.Rect.Y = 0
            Me.Rect.X = 320

            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.Text = "Shear Strength"
            Txt.X = 5
            Txt.Y = 3
            Me.Texts.Add(Txt)
            Dim Txt2 As New AdjustableText(New Font("Arial", 10))
            Txt2.TextType = ConsoleEnums.ItemObjType.FdnDesignInpForceStab
            Txt2.TextSubType = ConsoleEnums.SubIDFdnDesignInpForceStab.PhiDegree
            Txt2.X = 160
            Txt2.Height = 18
            Txt2.Y = 3
            Txt2.Width = 220
            Txt2.HorizontalAligment = ConsoleEnums.HorizontalAligment.Right
            Me.Texts.Add(Txt2)
            Dim Txt3 As New AdjustableText(New Font("Arial", 10))
            Txt3.TextType = ConsoleEnums.ItemObjType.KpaUnit
            Txt3.X = 400
            Txt3.Y = 3
            Me.Texts.Add(Txt3)

        End Sub

        ''' <summary>
        ''' Same right-column layout at Y 22, with a literal "%" at X 400 in place of a typed unit
        ''' item.
        ''' </summary>
        Public Sub SetStrainAtFailureGeotestBottomRight()
            Me.Rect.Width = 450
            Me.Rect.Height = 22
            Me.Rect.Y = 22
            Me.Rect.X = 320

            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.Text = "Strain at Failure"
            Txt.X = 5
            Txt.Y = 3
            Me.Texts.Add(Txt)
            Dim Txt2 As New AdjustableText(New Font("Arial", 10))
            Txt2.TextType = ConsoleEnums.ItemObjType.FdnDesignInpForceStab
            Txt2.TextSubType = ConsoleEnums.SubIDFdnDesignInpForceStab.BackBreakAngle
            Txt2.X = 160
            Txt2.Height = 18
            Txt2.Y = 3
            Txt2.Width = 220
            Txt2.HorizontalAligment = ConsoleEnums.HorizontalAligment.Right
            Me.Texts.Add(Txt2)

            Dim Txt3 As New AdjustableText(New Font("Arial", 10))
            Txt3.Text = "%"
            Txt3.X = 400
            Txt3.Y = 3
            Me.Texts.Add(Txt3)

        End Sub
        ''' <summary>
        ''' Same right-column layout at Y 44, ending with a KpaUnit-typed unit item at X 400.
        ''' </summary>
        Public Sub SetConfiningPressureGeotestBottomRight()
            Me.Rect.Width = 450
            Me.Rect.Height = 22
            Me.Rect.Y = 44
            Me.Rect.X = 320

            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.Text = "Confining Pressure"
            Txt.X = 5
            Txt.Y = 3
            Me.Texts.Add(Txt)
            Dim Txt2 As New AdjustableText(New Font("Arial", 10))

            Txt2.TextType = ConsoleEnums.ItemObjType.FdnDesignInpForceStab
            Txt2.TextSubType = ConsoleEnums.SubIDFdnDesignInpForceStab.BackfillUnitWeight
            Txt2.X = 160
            Txt2.Height = 18
            Txt2.Y = 3
            Txt2.Width = 220
            Txt2.HorizontalAligment = ConsoleEnums.HorizontalAligment.Right
            Me.Texts.Add(Txt2)
            Dim Txt3 As New AdjustableText(New Font("Arial", 10))

            Txt3.TextType = ConsoleEnums.ItemObjType.KpaUnit
            Txt3.X = 400
            Txt3.Y = 3
            Me.Texts.Add(Txt3)

        End Sub

        ''' <summary>
        ''' Right-column cell at Y 88 with no unit item. Its value field starts later, at X 200 with
        ''' width 180, but still ends at X 380 like the other right-column values.
        ''' </summary>
        Public Sub SetVoidRatioGeotestBottomRight()

            Me.Rect.Width = 450
            Me.Rect.Height = 22
            Me.Rect.Y = 88
            Me.Rect.X = 320

            Dim Txt As New AdjustableText(New Font("Arial", 10))
            Txt.Text = "Initial Void Ratio"
            Txt.X = 5
            Txt.Y = 3
            Me.Texts.Add(Txt)
            Dim Txt2 As New AdjustableText(New Font("Arial", 10))
            Txt2.TextType = ConsoleEnums.ItemObjType.FdnDesignInpForceStab
            Txt2.TextSubType = ConsoleEnums.SubIDFdnDesignInpForceStab.VoidRatio
            Txt2.X = 200
            Txt2.Height = 18
            Txt2.Y = 3
            Txt2.Width = 180
            Txt2.HorizontalAligment = ConsoleEnums.HorizontalAligment.Right
            Me.Texts.Add(Txt2)

        End Sub

        ''' <summary>
        ''' Shifts only the box's rectangle. Text positions are offsets inside the box and are left
        ''' unchanged, so the texts move with it. DX and DY are only read.
        ''' </summary>
        Public Sub Move(ByRef DX As Integer, ByRef DY As Integer)
            Me.Rect.X += DX
            Me.Rect.Y += DY
        End Sub
        ''' <summary>
        ''' Writes one HeaderBox element whose child elements use the same names that ReadXML
        ''' matches, including the spelling "IsMergingColum". Renaming one side breaks loading of
        ''' saved templates. Numeric and Boolean values are converted to strings by VB's implicit
        ''' conversion.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("HeaderBox")
            w.WriteStartAttribute("ID", ID)
            w.WriteElementString("X", Me.Rect.X)
            w.WriteElementString("Y", Me.Rect.Y)
            w.WriteElementString("Width", Me.Rect.Width)
            w.WriteElementString("Height", Me.Rect.Height)
            w.WriteElementString("Placement", Me.Placement)
            w.WriteElementString("IsMergingColum", Me.IsMergingColumns)
            w.WriteElementString("C1", Me.C1)
            w.WriteElementString("C2", Me.C2)
            w.WriteElementString("OnPrintVersionOnly", Me.OnPrintVersionOnly)
            ' Starts at -1 and is incremented before each write, so children are numbered 0, 1, 2
            ' in list order.
            Dim ChildID As Integer = -1
            For Each txt As AdjustableText In Me.Texts
                ChildID += 1
                txt.WriteToXML(w, ChildID)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Expects the child nodes of a HeaderBox element. Names it does not recognise are ignored.
        ''' Fields with no matching element keep their current values, but Texts is always replaced.
        ''' </summary>
        Public Sub ReadXML(ByRef x As Xml.XmlNodeList)
            ' Clearing first keeps a reload from appending to texts already present, for example
            ' ones added by a Set method.
            Me.Texts.Clear()
            For Each n As Xml.XmlNode In x
                Select Case n.LocalName
                    Case "X"
                        ' InnerText is converted to the field's type by VB's implicit conversion,
                        ' which throws InvalidCastException on non-numeric text such as an empty
                        ' element.
                        Me.Rect.X = n.InnerText
                    Case "Y"
                        Me.Rect.Y = n.InnerText
                    Case "Width"
                        Me.Rect.Width = n.InnerText
                    Case "Height"
                        Me.Rect.Height = n.InnerText
                    Case "Placement"
                        Me.Placement = n.InnerText
                    Case "IsMergingColum"
                        Me.IsMergingColumns = n.InnerText
                    Case "C1"
                        Me.C1 = n.InnerText
                    Case "C2"
                        Me.C2 = n.InnerText
                    Case "OnPrintVersionOnly"
                        Me.OnPrintVersionOnly = n.InnerText

                    ' Each AdjustableText element becomes a new item that parses its own children,
                    ' added in document order so the order written by WriteToXML is restored.
                    Case "AdjustableText"
                        Dim Text As New AdjustableText
                        Text.ReadXML(n.ChildNodes)
                        Me.Texts.Add(Text)

                End Select
            Next
        End Sub
        ''' <summary>
        ''' Copies the box settings onto a new HeaderBox and fills its Texts with per-item clones,
        ''' so editing a text in the copy does not touch this box's list entries.
        ''' </summary>
        Public Function CLone() As HeaderBox
            Dim Box As New HeaderBox
            Box.Rect = Me.Rect
            Box.Placement = Me.Placement
            Box.IsMergingColumns = Me.IsMergingColumns
            Box.OnPrintVersionOnly = Me.OnPrintVersionOnly
            Box.C1 = Me.C1
            Box.C2 = Me.C2
            For Each txt As AdjustableText In Me.Texts
                Box.Texts.Add(txt.Clone)
            Next
            Return Box
        End Function
        ''' <summary>
        ''' Scales horizontal values by x and vertical values by y, then passes the same factors and
        ''' the RescaleFont flag to every text.
        ''' </summary>
        Public Sub Rescale(ByRef x As Double, ByRef y As Double, ByVal RescaleFont As Boolean)

            ' CInt rounds half to even, so boxes can drift apart by a unit. For example, at x =
            ' 0.5 a box at X 655, width 115 becomes X 328 (327.5 rounds up to even), width 58
            ' (57.5 rounds to even), ending at 386 rather than 385.
            Me.Rect.X = CInt(Me.Rect.X * x)
            Me.Rect.Width = CInt(Me.Rect.Width * x)

            Me.Rect.Y = CInt(Me.Rect.Y * y)
            Me.Rect.Height = CInt(Me.Rect.Height * y)
            For Each txt As AdjustableText In Me.Texts
                txt.Rescale(x, y, RescaleFont)
            Next
        End Sub
    End Class


End Module
