' Text tables and series legends drawn on report pages and graphs.
Imports System.Drawing
Imports System.Collections.Generic

Partial Module MODgraphs
    ''' <summary>
    ''' Draws Cells(column, row) as a ruled table and returns the Y just below it. Rows 0 to
    ''' LastHeaderRow are headers (bold, filled when UseFill). Columns share TableWidth in
    ''' proportion to their widest text (natural widths when TableWidth is 0 or less). ShowTitle
    ''' writes Title above in TitleFont. Fill is a Color (header rows) or a Brush() (one per row,
    ''' Nothing leaves a row white). Anchor: 1 puts Xo at the right edge, 2 Xo right and Yo bottom,
    ''' 3 Yo at the bottom; others put (Xo, Yo) at the top left. FirstCol and LastRowHint are kept
    ''' for the callers' form: every cell of the array is drawn.
    ''' </summary>
    Public Function DrawTableGR(ByRef g As Graphics, ByVal DrawLines As Boolean, ByVal FirstCol As Integer, ByVal LastRowHint As Integer, ByVal LastHeaderRow As Integer,
                                ByVal Xo As Integer, ByVal Yo As Integer, ByRef Cells(,) As String, ByVal ShowTitle As Boolean, ByVal Title As String,
                                ByVal FontSize As Integer, ByVal TableWidth As Integer, ByVal TitleFont As Font, ByVal CellFont As Font, ByVal UseFill As Boolean,
                                Optional ByVal Fill As Object = Nothing, Optional ByVal TextColor As Object = Nothing, Optional ByVal Anchor As Integer = -1) As Integer
        If Cells Is Nothing Then Return Yo
        If CellFont Is Nothing Then CellFont = New Font("Arial", Math.Max(FontSize, 6))
        If TitleFont Is Nothing Then TitleFont = New Font(CellFont, FontStyle.Bold)
        Dim nC As Integer = Cells.GetUpperBound(0), nR As Integer = Cells.GetUpperBound(1)
        Dim bold As New Font(CellFont, FontStyle.Bold)
        Dim w(nC) As Single, tot As Single = 0, rh As Single = CellFont.GetHeight(g) + 4
        For c As Integer = 0 To nC
            w(c) = 20
            For r As Integer = 0 To nR
                If Cells(c, r) <> "" Then w(c) = Math.Max(w(c), g.MeasureString(Cells(c, r), If(r <= LastHeaderRow, bold, CellFont)).Width + 6)
            Next
            tot += w(c)
        Next
        If TableWidth > 0 AndAlso tot > 0 Then
            For c As Integer = 0 To nC : w(c) *= TableWidth / tot : Next
            tot = TableWidth
        End If
        Dim th As Single = If(ShowTitle AndAlso Title <> "", TitleFont.GetHeight(g) + 4, 0)
        Dim H As Single = th + rh * (nR + 1)
        Dim x0 As Single = Xo, y0 As Single = Yo
        If Anchor = 1 OrElse Anchor = 2 Then x0 = Xo - tot
        If Anchor = 2 OrElse Anchor = 3 Then y0 = Yo - H
        Dim tcol As Color = If(TypeOf TextColor Is Color AndAlso Not UseFill, CType(TextColor, Color), Color.Black)
        Using tb As New SolidBrush(tcol), sf As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
            If th > 0 Then g.DrawString(Title, TitleFont, Brushes.Black, x0, y0)
            Dim y As Single = y0 + th
            For r As Integer = 0 To nR
                Dim br As Brush = Nothing
                If UseFill Then
                    Dim bs() As Brush = TryCast(Fill, Brush())
                    If bs IsNot Nothing Then
                        If r <= bs.GetUpperBound(0) Then br = bs(r)
                    ElseIf TypeOf Fill Is Color AndAlso r <= LastHeaderRow Then
                        br = New SolidBrush(CType(Fill, Color))
                    End If
                End If
                Dim x As Single = x0
                For c As Integer = 0 To nC
                    Dim rc As New RectangleF(x, y, w(c), rh)
                    g.FillRectangle(If(br, Brushes.White), rc)
                    If DrawLines Then g.DrawRectangle(Pens.Black, x, y, w(c), rh)
                    If Cells(c, r) <> "" Then g.DrawString(Cells(c, r), If(r <= LastHeaderRow, bold, CellFont), tb, rc, sf)
                    x += w(c)
                Next
                y += rh
            Next
            If DrawLines Then g.DrawRectangle(Pens.Black, x0, y0 + th, tot, rh * (nR + 1))
        End Using
        Return CInt(y0 + H)
    End Function

    ''' <summary>A report table (Cells(column, row)) on a Graphics or a print page, natural column
    ''' widths; with TwoHeaderRows rows 0 and 1 are headers, else row 0 only.</summary>
    Public Function DrawTable(ByRef target As Object, ByVal Xo As Integer, ByVal Yo As Integer, ByRef Cells(,) As String, Optional ByVal TwoHeaderRows As Boolean = True,
                              Optional ByVal Title As String = "", Optional ByVal FontSize As Integer = 10) As Integer
        Dim g As Graphics = TryCast(target, Graphics)
        If g Is Nothing AndAlso TypeOf target Is Printing.PrintPageEventArgs Then g = CType(target, Printing.PrintPageEventArgs).Graphics
        If g Is Nothing Then Return Yo
        Dim f As New Font("Arial", Math.Max(FontSize - 2, 6)), tf As New Font("Arial", FontSize, FontStyle.Bold)
        Return DrawTableGR(g, True, 0, 0, If(TwoHeaderRows, 1, 0), Xo, Yo, Cells, True, Title, FontSize, 0, tf, f, True, Color.LightGray)
    End Function

    ''' <summary>Legend of every series in the corner MyG.LegendLocate names (0 top right, 3 bottom right).</summary>
    Public Sub DrawLegend(ByRef g As Graphics, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByRef MyD() As DataSeriesSettings, ByVal MyWidth As Integer, ByVal MyHeight As Integer)
        If MyD Is Nothing Then Return
        Dim L As New List(Of DataSeriesSettings)(MyD), idx As New List(Of Integer)
        For i As Integer = 0 To L.Count - 1 : idx.Add(i) : Next
        MOD_SoilStatisticalGraphs.SoilStatisticalDrawGraph.DrawLegendBase(g, Xo, Yo, MyG, L, MyWidth, MyHeight, idx, MyG.LegendLocate)
    End Sub

    Public Sub DrawLegendGR(ByRef g As Graphics, ByVal MyWidth As Integer, ByVal MyHeight As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByRef MyD() As DataSeriesSettings)
        DrawLegend(g, Xo, Yo, MyG, MyD, MyWidth, MyHeight)
    End Sub
End Module
