Imports System.Drawing

Partial Module MODgraphs

    ''' <summary>
    ''' How one data series is drawn: line pen, fill, markers, value labels and titles. A
    ''' Structure, so Dim without New is usable at once; pens and brushes are shared by copies.
    ''' DataSerriesSettingsToString / FromString save and read it.
    ''' </summary>
    Public Structure DataSeriesSettings
        Public Title As String, ShortTitle As String
        ''' <summary>AutoLine is saved with the series; UseLine joins points with the pen.</summary>
        Public AutoLine As Boolean, UseLine As Boolean
        Public MyPen As Pen
        Public MyFillBrush As SolidBrush
        ''' <summary>MarkStyle 0 draws no markers; above 0 it picks the marker shape.</summary>
        Public MarkStyle As Integer, MarkSize As Integer
        Public ForeColor As Color, BackColor As Color, UseBackColor As Boolean
        ''' <summary>Last index of the data (not a count).</summary>
        Public nData As Integer
        Public ShowXvalues As Boolean, ShowYvalues As Boolean
        Public FillSeries As Boolean
        Public CustomType As DSCustomType
        Public ShowArrows As Boolean, ArrowsPointOut As Boolean
    End Structure

    ''' <summary>
    ''' Resets DS to a plain series in MyColor: a 1 px line with no markers, labels, fill or
    ''' arrows, a fill brush and marker colours of MyColor, and marker size 5. Titles are kept.
    ''' </summary>
    Public Sub DefaultSingleDataSeriesSettings(ByRef DS As DataSeriesSettings, ByVal MyColor As Color)
        With DS
            .AutoLine = True
            .UseLine = True
            .MyPen = New Pen(MyColor, 1)
            .MyFillBrush = New SolidBrush(MyColor)
            .MarkStyle = 0
            .MarkSize = 5
            .ForeColor = MyColor
            .BackColor = MyColor
            .UseBackColor = False
            .ShowXvalues = False
            .ShowYvalues = False
            .FillSeries = False
            .CustomType = DSCustomType.LineBelowGround
            .ShowArrows = False
            .ArrowsPointOut = False
        End With
    End Sub

    ''' <summary>
    ''' Resets every series of DS as DefaultSingleDataSeriesSettings does; a DS that is Nothing
    ''' becomes one series.
    ''' </summary>
    Public Sub DefaultDataSeriesSettings(ByRef DS() As DataSeriesSettings, ByVal MyColor As Color)
        If DS Is Nothing Then ReDim DS(0)
        For i As Integer = 0 To DS.GetUpperBound(0)
            DefaultSingleDataSeriesSettings(DS(i), MyColor)
        Next
    End Sub

    ''' <summary>
    ''' Draws the points of PT as DrawDataSeriesGR does with arrays. With UseLine False each point
    ''' is drawn on its own, so only its mark and value label appear and no line joins them.
    ''' </summary>
    Public Sub DrawDataSeriesGR(ByRef g As Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByVal Xo As Double, ByVal Yo As Double,
                                ByRef MyD As DataSeriesSettings, ByRef MyG As GraphSetting, ByRef PT As List(Of Dpoint), ByRef XSP As Integer, ByRef YSP As Integer, ByRef MyFont As Font)
        If PT Is Nothing OrElse PT.Count = 0 Then Exit Sub
        Dim X() As Double = PT.Select(Function(P) P.X).ToArray(), Y() As Double = PT.Select(Function(P) P.Y).ToArray()
        If MyD.UseLine Then
            DrawDataSeriesGR(g, MyWidth, MyHeight, Xo, Yo, MyD, MyG, X, Y, X.Length - 1, XSP, YSP, MyFont)
        Else
            For i As Integer = 0 To X.Length - 1
                DrawDataSeriesGR(g, MyWidth, MyHeight, Xo, Yo, MyD, MyG, {X(i)}, {Y(i)}, 0, XSP, YSP, MyFont)
            Next
        End If
    End Sub

End Module
