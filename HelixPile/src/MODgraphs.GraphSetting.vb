Imports System.Drawing

Partial Module MODgraphs

    ''' <summary>
    ''' Axis, scale, grid and legend settings of one graph. A Structure: Dim without New gives a
    ''' usable setting with every number 0, every flag False and every pen and title Nothing, and
    ''' assigning it to another variable copies the values (pens are shared). GraphSettingsClass
    ''' is its serialisable mirror (DumpGraphicSettings).
    ''' </summary>
    Public Structure GraphSetting
        Public Xmax As Double, Xmin As Double, Ymax As Double, Ymin As Double, XaxisPen As Pen, YaxisPen As Pen, CrossY_X As Double, CrossX_Y As Double
        Public ReverseX As Boolean, ReverseY As Boolean
        Public UseAutoScale As Boolean, UseAutoScaleX As Boolean, UseAutoScaleY As Boolean
        ''' <summary>Pixels per unit; a negative ScaleY plots larger values higher.</summary>
        Public ScaleX As Double, ScaleY As Double
        Public ShowX As Boolean, ShowY As Boolean
        Public UseMajorTickX As Boolean, UseMinorTickX As Boolean, UseMajorTickY As Boolean, UseMinorTickY As Boolean
        Public TickSizeX As Integer, TickSizeY As Integer, TickSizeXmin As Integer, TickSizeYmin As Integer
        Public MajorGridX As Double, MinorGridX As Double, UseMinorGridX As Boolean, UseMajorGridX As Boolean
        Public MajorGridY As Double, MinorGridY As Double, UseMinorGridY As Boolean, UseMajorGridY As Boolean
        Public MinorGridPenX As Pen, MajorGridPenX As Pen
        Public MinorGridPenY As Pen, MajorGridPenY As Pen
        Public Xtitle As String, Ytitle As String
        ''' <summary>LegendLocate 0 is top right and 3 is bottom right (see PrintLegend).</summary>
        Public ShowLegend As Boolean, LegendLocate As Integer
        Public LogScaleX As Boolean
        ''' <summary>When CustomLocateZeroX is set, result diagrams take their zero line at the
        ''' pixel CustomLocation instead of the one computed from Xmin and ScaleX.</summary>
        Public CustomLocateZeroX As Boolean, CustomLocation As Point
        ''' <summary>Draws the X axis along the bottom of the graph instead of the top.</summary>
        Public XAxisLocationBottom As Boolean
        ''' <summary>SetDrawingScales gives both axes the smaller of the two scale magnitudes.</summary>
        Public SameScales As Boolean

        ''' <summary>
        ''' Fill colour of result series MyN (a stage); the palette repeats every eight stages.
        ''' </summary>
        Public Function ColorRange(ByVal MyN As Integer) As Color
            Dim C() As Color = {Color.LightGreen, Color.LightBlue, Color.Orange, Color.Plum, Color.Khaki, Color.LightCoral, Color.Aquamarine, Color.LightSalmon}
            Return C(Math.Abs(MyN) Mod C.Length)
        End Function

        ''' <summary>
        ''' Sets ScaleX and ScaleY for a drawing room of MyWidth x MyHeight pixels with margins XspL
        ''' and Ysp, as the module's SetDrawingScales does.
        ''' </summary>
        Public Sub SetDrawingScales(ByVal MyWidth As Integer, ByVal MyHeight As Integer, ByVal XspL As Integer, ByVal Ysp As Integer)
            ' Me cannot be passed ByRef from inside a Structure, so a copy is scaled and its
            ' scales are taken back; SetDrawingScales changes nothing else.
            Dim G As GraphSetting = Me
            MODgraphs.SetDrawingScales(G, MyWidth, MyHeight, XspL, Ysp)
            ScaleX = G.ScaleX
            ScaleY = G.ScaleY
        End Sub
    End Structure

End Module
