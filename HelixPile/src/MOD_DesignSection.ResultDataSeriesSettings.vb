' Rebuilds the array of plot settings for the result series drawn along a design section, and
' resets the left and right stacking options of each design section in the project. The caller
' passes a Boolean array, and only its upper bound is used: it fixes the size of the recreated
' settings array. Each configured slot is first filled with defaults through
' MODgraphs.DefaultSingleDataSeriesSettings and then given its own titles, colours, brush, arrows
' and plot type. Every fill brush takes its alpha from the caller's transparency value, and
' several slots copy their fill flag from slots set earlier, so the block order matters. Last, the
' array is handed to ResetResultDataSeriesSettingsLanguage, which runs whether or not the blocks
' before it all succeeded.
Imports clipper2lib
Imports MathNet.Numerics
Imports System.Drawing

Partial Module MOD_DesignSection

    ''' <summary>
    ''' Results reach the caller only through the ByRef MyDS array; the function value is never
    ''' assigned, so it returns Nothing. MyDR contributes nothing but its upper bound, so after the
    ''' call both arrays share one index range, and every slot index used below must fit inside it.
    ''' ResultTransparency becomes the alpha channel of every fill brush and must lie in 0 to 255,
    ''' because Color.FromArgb throws on other values.
    ''' </summary>
    Function ResetResultDataSeriesSettings(ByRef MyDS() As MODgraphs.DataSeriesSettings,
                               ByRef MyDR() As Boolean, ByRef ResultTransparency As Integer)

        ' i first counts design sections, then is reused as the index of the series slot that each
        ' block below configures.
        Dim i As Integer
        ' Holds the upper bound of MyDR, not its length: a 53-element MyDR gives 52, which is the
        ' smallest bound that lets every block below run.
        Dim Ndata As Integer

        'stacking-diagrams options:
        Try

            ' An empty design-section array has an upper bound of -1, so the loop body never runs.
            ' If the array is Nothing, the call throws, the empty Catch swallows it, and the
            ' series settings below are still rebuilt. A failure part way through the loop leaves
            ' the later sections unchanged.
            For i = 0 To Mod_3D_project.DesignSections().GetUpperBound(0)
                ' Every section gets the same pair, -1 on the left and 1 on the right, whatever
                ' values it held before.
                Mod_3D_project.DesignSections(i).StackDiagramsTypeL = -1
                Mod_3D_project.DesignSections(i).StackDiagramsTypeR = 1
            Next
        Catch ex As Exception
        End Try

        ' One Try covers all the slots. An exception in any block, such as a slot index above
        ' Ndata or a transparency outside 0 to 255, skips every block after it. Slots already
        ' configured keep their settings, and the rest stay as ReDim left them.
        Try

            ' If MyDR is Nothing, this line throws before the ReDim, so MyDS keeps whatever array
            ' the caller passed in.
            Ndata = MyDR.GetUpperBound(0)
            ' ReDim without Preserve discards the caller's previous settings and creates Ndata + 1
            ' fresh elements. With an upper bound of 40, for example, the blocks for slots 0 to 40
            ' run, and the block for slot 41 throws and ends the Try.
            ReDim MyDS(Ndata)

            ' i is assigned explicitly before each block, so the number written here decides which
            ' element the block configures, not the block's position in the list.
            i = 0
            ' Each block starts from the defaults with a black base colour. Any property the block
            ' leaves out, such as slot 9's pen colour, therefore comes from this call and not from
            ' an earlier reset.
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Effective hor. soil pressures"
            MyDS(i).ShortTitle = "Soil sh'"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.Red
            MyDS(i).MyPen.Color = Color.Red
            ' A new brush is created for every slot, so no two slots configured here share one
            ' brush object.
            MyDS(i).MyFillBrush = New SolidBrush(Color.Yellow)
            ' Keeps the brush's red, green and blue values and replaces only the alpha. For yellow
            ' (255, 255, 0) with a transparency of 128, the fill becomes ARGB (128, 255, 255, 0),
            ' a half-transparent yellow. A value of 255 leaves the fill opaque, and 0 makes it
            ' fully transparent.
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).FillSeries = True
            ' Slot 0 shows arrows flagged to point inward (ArrowsPointOut False). Slot 10 is the
            ' only slot here whose arrows are flagged to point out.
            MyDS(i).ShowArrows = True
            MyDS(i).ArrowsPointOut = False
            ' Slots 0 to 4, 6 to 10, 23, 30 to 32 and 49 to 52 use LineBelowGround. Slots 24, 26
            ' to 29 and 33 to 48 use Points instead.
            MyDS(i).CustomType = MODgraphs.DSCustomType.LineBelowGround

            i = 1
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            ' Slots 1, 2, 8 and 9 set neither ShowArrows nor ArrowsPointOut, so both keep the
            ' values the defaults call gave them.
            MyDS(i).Title = "Total vertical soil pressures"
            MyDS(i).ShortTitle = "Soil svt"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.Brown
            MyDS(i).MyPen.Color = Color.Brown
            MyDS(i).MyFillBrush = New SolidBrush(Color.Brown)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.LineBelowGround

            i = 2
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Effective vertical soil pressures"
            MyDS(i).ShortTitle = "Soil sv'"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.Olive
            MyDS(i).MyPen.Color = Color.Olive
            MyDS(i).MyFillBrush = New SolidBrush(Color.Olive)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.LineBelowGround

            i = 3
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Net total wall pressures (factored)"
            MyDS(i).ShortTitle = "net hor. WL"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.Orange
            ' ForeColor, the pen colour and the fill brush are set independently, so one slot can
            ' use three different colours, as this one does with orange, magenta and medium violet
            ' red.
            MyDS(i).MyPen.Color = Color.Magenta
            MyDS(i).MyFillBrush = New SolidBrush(Color.MediumVioletRed)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).FillSeries = True
            MyDS(i).ShowArrows = True
            MyDS(i).ArrowsPointOut = False
            MyDS(i).CustomType = MODgraphs.DSCustomType.LineBelowGround

            i = 4
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Net Factored Water Pressures"
            MyDS(i).ShortTitle = "water uNet"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.LightBlue
            MyDS(i).MyPen.Color = Color.DarkBlue
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightSeaGreen)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = True
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.LineBelowGround

            ' The next block is for slot 6. Slot 5 has no block and keeps what ReDim put in it.
            i = 6
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Water Pressures"
            MyDS(i).ShortTitle = "water u"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.LightBlue
            MyDS(i).MyPen.Color = Color.Blue
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightBlue)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = True
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.LineBelowGround

            i = 7
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Surcharge"
            MyDS(i).ShortTitle = "sur. q"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.OrangeRed
            MyDS(i).MyPen.Color = Color.OrangeRed
            MyDS(i).MyFillBrush = New SolidBrush(Color.Orange)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = True
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.LineBelowGround

            i = 8
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Wall Bending"
            MyDS(i).ShortTitle = "Moment"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.Black
            MyDS(i).MyPen.Color = Color.Black
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightGreen)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.LineBelowGround


            i = 9
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Wall Shear"
            MyDS(i).ShortTitle = "Shear"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.DarkBlue
            ' Slot 9 never assigns MyPen.Color, so its outline keeps whatever pen colour the
            ' defaults call just above left it with.
            MyDS(i).MyFillBrush = New SolidBrush(Color.DarkCyan)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.LineBelowGround

            i = 10
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Wall Displacement"
            MyDS(i).ShortTitle = "Wall Dx"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.LightGray
            MyDS(i).MyPen.Color = Color.Gray
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightGray)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = True
            MyDS(i).ArrowsPointOut = True
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.LineBelowGround

            ' Slots 11 to 22 have no block here. If Ndata is below 23, this assignment throws, the
            ' Try ends, and slot 23 and every later slot stay unconfigured.
            i = 23
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Seismic pressures"
            MyDS(i).ShortTitle = "EQ."
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.Orange
            MyDS(i).MyPen.Color = Color.OrangeRed
            MyDS(i).MyFillBrush = New SolidBrush(Color.Silver)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = True
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.LineBelowGround

            i = 24
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Pile Settlement"
            MyDS(i).ShortTitle = "Pile settlement y"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.LightGray
            MyDS(i).MyPen.Color = Color.Gray
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightGray)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            ' Slot 24 switches off both the fill and the arrows explicitly, so neither depends on
            ' the defaults.
            MyDS(i).FillSeries = False
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points


            ' Slot 25 has no block, and this one configures slot 26.
            i = 26
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Axial load"
            MyDS(i).ShortTitle = "Axial load"
            MyDS(i).MarkStyle = 0
            ' Color.Empty is the unset colour value (IsEmpty is True), not a named colour. Slot 27
            ' sets ForeColor the same way.
            MyDS(i).ForeColor = Color.Empty

            MyDS(i).MyPen.Color = Color.DarkRed
            ' The dash style is changed on the pen the slot already holds after the defaults call.
            ' Slot 38 is the only other slot here that changes it.
            MyDS(i).MyPen.DashStyle = Drawing2D.DashStyle.DashDot
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightGray)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = False
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points

            i = 27
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Shear capacity"
            MyDS(i).ShortTitle = "Wall Vcap"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.Empty
            MyDS(i).MyPen.Color = Color.DarkRed

            MyDS(i).MyFillBrush = New SolidBrush(Color.LightGray)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = False
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points


            i = 28
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "GEO capacity vs depth (+comp)"
            MyDS(i).ShortTitle = "Axial cap GEO (+comp.)"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.Violet
            MyDS(i).MyPen.Color = Color.DarkViolet
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightBlue)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            ' Copying from slot 8 ties this fill flag to that slot's value: slot 8 was set True
            ' above, so slot 28 fills too. The copy only works because slot 8 is configured first;
            ' moving this block above slot 8's block would copy an unconfigured value. Slots 31,
            ' 33, 34 and 41 copy slot 8 the same way.
            MyDS(i).FillSeries = MyDS(8).FillSeries
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points


            i = 29
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Hydraulic Gradient"
            MyDS(i).ShortTitle = "iHYD"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.DarkBlue
            MyDS(i).MyPen.Color = Color.DarkBlue
            MyDS(i).MyFillBrush = New SolidBrush(Color.CornflowerBlue)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            ' Copies slot 0's fill flag, which the first block set to True.
            MyDS(i).FillSeries = MyDS(0).FillSeries
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points


            i = 30
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Combined wall check ratio"
            MyDS(i).ShortTitle = "Wall comb."
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.DarkBlue
            MyDS(i).MyPen.Color = Color.DarkBlue
            MyDS(i).MyFillBrush = New SolidBrush(Color.CornflowerBlue)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            ' Slots 30 and 32 both copy slot 9's fill flag, which that slot's block set to True,
            ' so the slot 9 block must keep running before them.
            MyDS(i).FillSeries = MyDS(9).FillSeries
            MyDS(i).CustomType = MODgraphs.DSCustomType.LineBelowGround

            i = 31
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Moment wall check ratio"
            MyDS(i).ShortTitle = "Moment RAT."
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.Black
            MyDS(i).MyPen.Color = Color.Black
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightGreen)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = MyDS(8).FillSeries
            MyDS(i).CustomType = MODgraphs.DSCustomType.LineBelowGround


            i = 32
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Shear wall check ratio"
            MyDS(i).ShortTitle = "Shear RAT."
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.DarkBlue
            MyDS(i).MyPen.Color = Color.DarkBlue
            MyDS(i).MyFillBrush = New SolidBrush(Color.DarkCyan)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = MyDS(9).FillSeries
            MyDS(i).CustomType = MODgraphs.DSCustomType.LineBelowGround

            i = 33
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Ultimate Cumulative Axial Geotech capacity (+comp)"
            MyDS(i).ShortTitle = "ULT axial CAP.geo (+comp.)"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.LightGreen
            MyDS(i).MyPen.Color = Color.DarkGreen
            MyDS(i).MyFillBrush = New SolidBrush(Color.Violet)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = MyDS(8).FillSeries
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points

            i = 34
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Design Cumulative Axial Geotech capacity (+comp)"
            MyDS(i).ShortTitle = "DES axial CAP.geo (+comp.)"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.Orange
            MyDS(i).MyPen.Color = Color.DarkOrange
            MyDS(i).MyFillBrush = New SolidBrush(Color.Violet)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = MyDS(8).FillSeries
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points


            i = 35
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "SPT Blow counts"
            MyDS(i).ShortTitle = "SPT N"
            ' Slots 35 and 36 use MarkStyle 4, and slots 39, 40 and 43 use 1, 2 and 3. Every other
            ' slot here sets 0, and every slot that changes MarkSize sets it to 7.
            MyDS(i).MarkStyle = 4
            MyDS(i).ForeColor = Color.Black
            ' Every slot that sets BackColor also turns on UseBackColor. Slot 35 pairs it with
            ' black, while slots 36, 39 and 40 pair it with Color.Empty.
            MyDS(i).BackColor = Color.Black
            MyDS(i).UseBackColor = True
            MyDS(i).MarkSize = 7
            MyDS(i).MyPen.Color = Color.DarkBlue
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightBlue)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = False
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points
            ' Only slots 35 and 43 set UseLine to False. Slots 36, 39, 40 and 44 to 48 set it to
            ' True, and every other slot keeps the value from the defaults.
            MyDS(i).UseLine = False


            i = 36
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Load test"
            MyDS(i).ShortTitle = "Test"
            MyDS(i).MarkStyle = 4
            MyDS(i).ForeColor = Color.Black
            MyDS(i).BackColor = Color.Empty
            MyDS(i).UseBackColor = True
            MyDS(i).MarkSize = 7
            MyDS(i).MyPen.Color = Color.Black
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightBlue)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = False
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points
            MyDS(i).UseLine = True

            i = 37
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "STR Design Capacity (+comp)"
            MyDS(i).ShortTitle = "DES axial CAP. STR"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.Orange
            MyDS(i).MyPen.Color = Color.Green
            MyDS(i).MyFillBrush = New SolidBrush(Color.Red)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            ' Unlike slots 28, 33 and 34, this capacity slot sets FillSeries directly to False
            ' instead of copying another slot's flag.
            MyDS(i).FillSeries = False
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points


            i = 38
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Ult. STR Capacity (+comp)"
            MyDS(i).ShortTitle = "ULT axial CAP. STR"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.Orange
            MyDS(i).MyPen.Color = Color.Red
            ' The second dash-dot pen, matching slot 26's style but drawn in red.
            MyDS(i).MyPen.DashStyle = Drawing2D.DashStyle.DashDot
            MyDS(i).MyFillBrush = New SolidBrush(Color.Red)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = False
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points

            i = 39
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Installation torque (EST)"
            MyDS(i).ShortTitle = "Torque"
            MyDS(i).MarkStyle = 1
            MyDS(i).ForeColor = Color.LightBlue
            MyDS(i).BackColor = Color.Empty
            MyDS(i).UseBackColor = True
            MyDS(i).MarkSize = 7
            MyDS(i).MyPen.Color = Color.DarkBlue
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightBlue)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = False
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points
            MyDS(i).UseLine = True

            i = 40
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Torque capacity"
            MyDS(i).ShortTitle = "Torque capacity"
            MyDS(i).MarkStyle = 2
            MyDS(i).ForeColor = Color.Magenta
            MyDS(i).BackColor = Color.Empty
            MyDS(i).UseBackColor = True
            MyDS(i).MarkSize = 7
            MyDS(i).MyPen.Color = Color.Violet
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightBlue)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = False
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points
            MyDS(i).UseLine = True

            i = 41
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "GEO.Ultimate vs depth (+comp)"
            MyDS(i).ShortTitle = "GEO.Ult (+comp.)"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.GreenYellow
            MyDS(i).MyPen.Color = Color.YellowGreen
            MyDS(i).MyFillBrush = New SolidBrush(Color.Violet)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = MyDS(8).FillSeries
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points

            i = 42
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Axial load (+comp)"
            MyDS(i).ShortTitle = "P.mob (+comp.)"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.OrangeRed
            MyDS(i).MyPen.Color = Color.DarkOrange
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightYellow)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            ' Slot 42 sets FillSeries directly instead of copying it, so its fill stays on even if
            ' slot 8's flag is changed later.
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points

            i = 43
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "RQD (%)"
            MyDS(i).ShortTitle = "RQD (%)"
            ' Slot 43 is the only slot that uses MarkStyle 3. Like slot 35, it turns off UseLine.
            MyDS(i).MarkStyle = 3
            MyDS(i).ForeColor = Color.Black
            MyDS(i).BackColor = Color.LightGray
            MyDS(i).UseBackColor = True
            MyDS(i).MarkSize = 7
            MyDS(i).MyPen.Color = Color.DarkBlue
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightBlue)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = False
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points
            MyDS(i).UseLine = False

            i = 44
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            ' The title is built from the Greek tau constant in Mod_Math followed by ".shaft",
            ' while the short title stays plain text.
            MyDS(i).Title = Mod_Math.GREEK_TAU + ".shaft"
            MyDS(i).ShortTitle = "Side shear"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.Black
            MyDS(i).BackColor = Color.LightGray
            MyDS(i).UseBackColor = True
            MyDS(i).MarkSize = 7
            MyDS(i).MyPen.Color = Color.DarkOrange
            MyDS(i).MyFillBrush = New SolidBrush(Color.Orange)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points
            MyDS(i).UseLine = True

            i = 45
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "qt"
            MyDS(i).ShortTitle = "CPT qt"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.Black
            MyDS(i).BackColor = Color.LemonChiffon
            MyDS(i).UseBackColor = True
            MyDS(i).MarkSize = 7
            MyDS(i).MyPen.Color = Color.Black
            ' Slots 45 and 46 use the same colour for BackColor and the fill brush. The brush then
            ' gets the transparency alpha, while BackColor keeps the named colour's full opacity.
            MyDS(i).MyFillBrush = New SolidBrush(Color.LemonChiffon)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points
            MyDS(i).UseLine = True

            i = 46
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "fs"
            MyDS(i).ShortTitle = "CPT fs"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.Black
            MyDS(i).BackColor = Color.LavenderBlush
            MyDS(i).UseBackColor = True
            MyDS(i).MarkSize = 7
            MyDS(i).MyPen.Color = Color.DarkGoldenrod
            MyDS(i).MyFillBrush = New SolidBrush(Color.LavenderBlush)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points
            MyDS(i).UseLine = True

            i = 47
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "u2"
            MyDS(i).ShortTitle = "CPT u2"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.Black
            MyDS(i).BackColor = Color.LavenderBlush
            MyDS(i).UseBackColor = True
            MyDS(i).MarkSize = 7
            MyDS(i).MyPen.Color = Color.DarkBlue
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightBlue)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points
            MyDS(i).UseLine = True

            i = 48
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Su or c'"
            MyDS(i).ShortTitle = "Cohesion"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.Black
            MyDS(i).BackColor = Color.LightGray
            MyDS(i).UseBackColor = True
            MyDS(i).MarkSize = 7
            MyDS(i).MyPen.Color = Color.DarkGreen
            MyDS(i).MyFillBrush = New SolidBrush(Color.MistyRose)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.Points
            MyDS(i).UseLine = True

            i = 49
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            ' Both titles include the Greek delta constant from Mod_Math; the short title is only
            ' that letter followed by z.
            MyDS(i).Title = "Displacement " & Mod_Math.GREEK_DELTA & "z"
            MyDS(i).ShortTitle = Mod_Math.GREEK_DELTA & "z"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.LightGray
            MyDS(i).MyPen.Color = Color.BlueViolet
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightGray)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.LineBelowGround

            i = 50
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Rotation"
            MyDS(i).ShortTitle = "Rot"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.LightGray
            MyDS(i).MyPen.Color = Color.BlueViolet
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightBlue)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = False
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.LineBelowGround


            i = 51
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Wave pressures"
            MyDS(i).ShortTitle = "Wave u"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.LightBlue
            MyDS(i).MyPen.Color = Color.LightBlue
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightCyan)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            ' Slots 51 and 52 repeat the pattern of water-pressure slots 4 and 6: arrows flagged
            ' inward, fill on, and LineBelowGround.
            MyDS(i).ShowArrows = True
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.LineBelowGround


            i = 52
            MODgraphs.DefaultSingleDataSeriesSettings(MyDS(i), Color.Black)
            MyDS(i).Title = "Flow pressures"
            MyDS(i).ShortTitle = "Flow u"
            MyDS(i).MarkStyle = 0
            MyDS(i).ForeColor = Color.AliceBlue
            MyDS(i).MyPen.Color = Color.DodgerBlue
            MyDS(i).MyFillBrush = New SolidBrush(Color.LightSkyBlue)
            MyDS(i).MyFillBrush.Color = Color.FromArgb(ResultTransparency, MyDS(i).MyFillBrush.Color.R, MyDS(i).MyFillBrush.Color.G, MyDS(i).MyFillBrush.Color.B)
            MyDS(i).ShowArrows = True
            MyDS(i).ArrowsPointOut = False
            MyDS(i).FillSeries = True
            MyDS(i).CustomType = MODgraphs.DSCustomType.LineBelowGround

        Catch ex As Exception
        End Try
        ' This call sits outside the Try, so it runs even when a block above failed part way, and
        ' it receives the array in whatever state that failure left. An exception raised inside it
        ' is not caught here and reaches the caller. LangNumber is not a parameter, so the
        ' language used depends on state outside this function.
        ResetResultDataSeriesSettingsLanguage(MyDS, LangNumber)
    End Function


End Module
