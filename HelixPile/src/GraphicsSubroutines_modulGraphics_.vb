' Builds translucent plot objects that show one result value per point of a polyline, drawn as a
' band beside that line. Each routine takes parallel arrays x, y, z and pypileres of n entries. It
' fills a GraphicsObjectInt in a fixed order: 2n strip vertices, quad indices joining the shifted
' baseline to the scaled curve, then an outline wire of n+2 points. After that it draws both parts
' at opacity 0.5. The four routines differ only in which result field they read (dx, dy or Paxial)
' and whether it moves points along X or Y.
Partial Module GraphicsSubroutines

    ''' <summary>
    ''' Plots the dx value of each result as an X offset from the baseline. The baseline itself is
    ''' the line moved by lo along X.
    ''' </summary>
    Friend Sub RenderPlotDx(x, y, z, pypileres, scale, lo, MyColor)
        'offset distance lo+
        Dim n As Integer = x.getupperbound(0) + 1
        Dim MyNewObject As New GraphicsObjectInt
        ' A strip of 2n vertices at 3 coordinates each needs 6n slots. There are n-1 quads at 4
        ' indices each. For n=3 that gives 18 vertex slots and 8 indices.
        ReDim MyNewObject.colors(3 * n * 2 - 1)
        ReDim MyNewObject.vertices(3 * n * 2 - 1)
        ReDim MyNewObject.indices(4 * (n - 1) - 1)

        MyNewObject.renderingStyle = 0
        Dim i As Integer
        Dim counter As Integer = 0
        ' Vertices 0..n-1 form the curve. For example, x=2, dx=0.01, scale=100 and lo=1 give an X
        ' of 2+1+1=4.
        For i = 0 To n - 1
            MyNewObject.vertices(counter) = x(i) + scale * pypileres(i).dx + lo 'x
            MyNewObject.vertices(counter + 1) = y(i)
            MyNewObject.vertices(counter + 2) = z(i)
            counter = counter + 3
        Next
        ' Vertices n..2n-1 form the baseline, moved by lo only. Baseline vertex n+i therefore sits
        ' under curve vertex i.
        For i = 0 To n - 1
            MyNewObject.vertices(counter) = x(i) + lo
            MyNewObject.vertices(counter + 1) = y(i)
            MyNewObject.vertices(counter + 2) = z(i)
            counter = counter + 3
        Next

        ' The color is set after the vertices are placed, and the point count n is passed with it.
        SetGraphicsIntColor(MyNewObject, n, MyColor)
        counter = 0

        ' Each quad runs i, i+1, n+i+1, n+i, which goes around its edge: along the curve, down to
        ' the baseline, then back. For n=3 and i=0 the quad is 0, 1, 4, 3.
        For i = 0 To n - 2
            MyNewObject.indices(counter) = i
            MyNewObject.indices(counter + 1) = i + 1
            MyNewObject.indices(counter + 2) = n + i + 1
            MyNewObject.indices(counter + 3) = n + i
            counter = counter + 4
        Next
        ' The outline has n+2 points: a baseline start, the n curve points and a baseline end.
        ' That makes n+1 segments, with 2 indices per segment. For n=3 this gives 15 coordinates
        ' and 8 indices.
        ReDim MyNewObject.Wirevertices(3 * (n + 2) - 1)
        ReDim MyNewObject.Wirecolors(3 * (n + 2) - 1)
        ReDim MyNewObject.Wireindices(2 * (n + 2 - 1) - 1)
        counter = 0
        ' The wire starts on the baseline under the first point, so the outline rises from the
        ' baseline to the curve.
        MyNewObject.Wirevertices(counter) = x(0) + lo
        MyNewObject.Wirevertices(counter + 1) = y(0)
        MyNewObject.Wirevertices(counter + 2) = z(0)
        counter = counter + 3
        For i = 0 To n - 1
            MyNewObject.Wirevertices(counter) = x(i) + scale * pypileres(i).dx + lo 'Wirex
            MyNewObject.Wirevertices(counter + 1) = y(i)
            MyNewObject.Wirevertices(counter + 2) = z(i)
            counter = counter + 3
        Next
        ' The wire ends on the baseline under the last point, which closes the band's open side.
        MyNewObject.Wirevertices(counter) = x(n - 1) + lo   'Wirex
        MyNewObject.Wirevertices(counter + 1) = y(n - 1)
        MyNewObject.Wirevertices(counter + 2) = z(n - 1)


        counter = 0
        ' The loop runs i from 0 to n, giving n+1 pairs (i, i+1). These link consecutive wire
        ' points and exactly fill the 2(n+1) indices.
        For i = 0 To n
            MyNewObject.Wireindices(counter) = i
            MyNewObject.Wireindices(counter + 1) = i + 1
            counter = counter + 2
        Next
        ' The wire and the filled strip are both drawn at opacity 0.5, so the band does not hide
        ' the geometry behind it.
        MyNewObject.drawWireOpacity(0.5)
        MyNewObject.drawGraphicsOpacity(0.5)
    End Sub

    ''' <summary>
    ''' Same layout as RenderPlotDx, but the dy value moves the curve along Y and lo moves the
    ''' baseline along Y. X and Z are copied unchanged.
    ''' </summary>
    Friend Sub RenderPlotDy(x, y, z, pypileres, scale, lo, MyColor)
        'offset distance lo+
        Dim n As Integer = x.getupperbound(0) + 1
        Dim MyNewObject As New GraphicsObjectInt
        ReDim MyNewObject.colors(3 * n * 2 - 1)
        ReDim MyNewObject.vertices(3 * n * 2 - 1)
        ReDim MyNewObject.indices(4 * (n - 1) - 1)

        MyNewObject.renderingStyle = 0
        Dim i As Integer
        Dim counter As Integer = 0
        For i = 0 To n - 1
            MyNewObject.vertices(counter) = x(i)
            ' For example, y=5, dy=0.02, scale=50 and lo=2 give a Y of 5+1+2=8.
            MyNewObject.vertices(counter + 1) = y(i) + scale * pypileres(i).dy + lo 'y
            MyNewObject.vertices(counter + 2) = z(i)
            counter = counter + 3
        Next
        For i = 0 To n - 1
            MyNewObject.vertices(counter) = x(i)
            MyNewObject.vertices(counter + 1) = y(i) + lo
            MyNewObject.vertices(counter + 2) = z(i)
            counter = counter + 3
        Next

        SetGraphicsIntColor(MyNewObject, n, MyColor)
        counter = 0

        For i = 0 To n - 2
            MyNewObject.indices(counter) = i
            MyNewObject.indices(counter + 1) = i + 1
            MyNewObject.indices(counter + 2) = n + i + 1
            MyNewObject.indices(counter + 3) = n + i
            counter = counter + 4
        Next
        ' The outline is built the same way: a baseline start, n curve points and a baseline end,
        ' all moved along Y.
        ReDim MyNewObject.Wirevertices(3 * (n + 2) - 1)
        ReDim MyNewObject.Wirecolors(3 * (n + 2) - 1)
        ReDim MyNewObject.Wireindices(2 * (n + 2 - 1) - 1)
        counter = 0
        MyNewObject.Wirevertices(counter) = x(0)
        MyNewObject.Wirevertices(counter + 1) = y(0) + lo
        MyNewObject.Wirevertices(counter + 2) = z(0)
        counter = counter + 3
        For i = 0 To n - 1
            MyNewObject.Wirevertices(counter) = x(i)
            MyNewObject.Wirevertices(counter + 1) = y(i) + scale * pypileres(i).dy + lo 'Wirey
            MyNewObject.Wirevertices(counter + 2) = z(i)
            counter = counter + 3
        Next
        MyNewObject.Wirevertices(counter) = x(n - 1)
        MyNewObject.Wirevertices(counter + 1) = y(n - 1) + lo 'Wirey
        MyNewObject.Wirevertices(counter + 2) = z(n - 1)

        counter = 0
        ' The n+1 segment pairs match the 2(n+1) wire indices allocated above.
        For i = 0 To n
            MyNewObject.Wireindices(counter) = i
            MyNewObject.Wireindices(counter + 1) = i + 1
            counter = counter + 2
        Next
        MyNewObject.drawWireOpacity(0.5)
        MyNewObject.drawGraphicsOpacity(0.5)
    End Sub
    ''' <summary>
    ''' Plots the Paxial value as an X offset, with the same strip and outline layout. Unlike the
    ''' other routines, it returns without drawing anything when x is Nothing.
    ''' </summary>
    Friend Sub RenderPlotPaxialOnX(x, y, z, pypileres, scale, Lo, MyColor)
        'offset distance Lo+
        If IsNothing(x) Then
            'nieco nie je ok
            Exit Sub
        End If


        ' The point count comes from x only, so y, z and pypileres must each hold at least n
        ' entries.
        Dim n As Integer = x.getupperbound(0) + 1
        Dim MyNewObject As New GraphicsObjectInt
        ReDim MyNewObject.colors(3 * n * 2 - 1)
        ReDim MyNewObject.vertices(3 * n * 2 - 1)
        ReDim MyNewObject.indices(4 * (n - 1) - 1)

        MyNewObject.renderingStyle = 0
        Dim i As Integer
        Dim counter As Integer = 0
        For i = 0 To n - 1
            ' For example, x=0, Paxial=-3, scale=0.5 and Lo=1 give an X of -0.5. A negative value
            ' places the curve on the other side of the baseline.
            MyNewObject.vertices(counter) = x(i) + scale * pypileres(i).Paxial + Lo 'x
            MyNewObject.vertices(counter + 1) = y(i)
            MyNewObject.vertices(counter + 2) = z(i)
            counter = counter + 3
        Next
        For i = 0 To n - 1
            MyNewObject.vertices(counter) = x(i) + Lo
            MyNewObject.vertices(counter + 1) = y(i)
            MyNewObject.vertices(counter + 2) = z(i)
            counter = counter + 3
        Next

        SetGraphicsIntColor(MyNewObject, n, MyColor)
        counter = 0

        For i = 0 To n - 2
            MyNewObject.indices(counter) = i
            MyNewObject.indices(counter + 1) = i + 1
            MyNewObject.indices(counter + 2) = n + i + 1
            MyNewObject.indices(counter + 3) = n + i
            counter = counter + 4
        Next
        ' The wire uses the same sizing as in RenderPlotDx: n+2 points and n+1 segments.
        ReDim MyNewObject.Wirevertices(3 * (n + 2) - 1)
        ReDim MyNewObject.Wirecolors(3 * (n + 2) - 1)
        ReDim MyNewObject.Wireindices(2 * (n + 2 - 1) - 1)
        counter = 0
        MyNewObject.Wirevertices(counter) = x(0) + Lo
        MyNewObject.Wirevertices(counter + 1) = y(0)
        MyNewObject.Wirevertices(counter + 2) = z(0)
        counter = counter + 3
        For i = 0 To n - 1
            MyNewObject.Wirevertices(counter) = x(i) + scale * pypileres(i).Paxial + Lo 'Wirex
            MyNewObject.Wirevertices(counter + 1) = y(i)
            MyNewObject.Wirevertices(counter + 2) = z(i)
            counter = counter + 3
        Next
        ' The wire closes back to the baseline under the last point.
        MyNewObject.Wirevertices(counter) = x(n - 1) + Lo   'Wirex
        MyNewObject.Wirevertices(counter + 1) = y(n - 1)
        MyNewObject.Wirevertices(counter + 2) = z(n - 1)


        counter = 0

        ' Segment pairs run i from 0 to n and fill all 2(n+1) wire indices.
        For i = 0 To n
            MyNewObject.Wireindices(counter) = i
            MyNewObject.Wireindices(counter + 1) = i + 1
            counter = counter + 2
        Next
        MyNewObject.drawWireOpacity(0.5)
        MyNewObject.drawGraphicsOpacity(0.5)
    End Sub

    ''' <summary>
    ''' Plots the Paxial value as a Y offset, using the same layout as RenderPlotDy but reading
    ''' Paxial instead of dy.
    ''' </summary>
    Friend Sub RenderPlotPaxialOnY(x, y, z, pypileres, scale, lo, MyColor)
        'offset distance lo+
        Dim n As Integer = x.getupperbound(0) + 1
        Dim MyNewObject As New GraphicsObjectInt
        ReDim MyNewObject.colors(3 * n * 2 - 1)
        ReDim MyNewObject.vertices(3 * n * 2 - 1)
        ReDim MyNewObject.indices(4 * (n - 1) - 1)

        MyNewObject.renderingStyle = 0
        Dim i As Integer
        Dim counter As Integer = 0
        For i = 0 To n - 1
            MyNewObject.vertices(counter) = x(i)
            ' For example, y=1, Paxial=4, scale=0.25 and lo=0 give a Y of 2.
            MyNewObject.vertices(counter + 1) = y(i) + scale * pypileres(i).Paxial + lo 'y
            MyNewObject.vertices(counter + 2) = z(i)
            counter = counter + 3
        Next
        For i = 0 To n - 1
            MyNewObject.vertices(counter) = x(i)
            MyNewObject.vertices(counter + 1) = y(i) + lo
            MyNewObject.vertices(counter + 2) = z(i)
            counter = counter + 3
        Next

        SetGraphicsIntColor(MyNewObject, n, MyColor)
        counter = 0

        ' Each quad joins curve vertices i and i+1 to baseline vertices n+i+1 and n+i.
        For i = 0 To n - 2
            MyNewObject.indices(counter) = i
            MyNewObject.indices(counter + 1) = i + 1
            MyNewObject.indices(counter + 2) = n + i + 1
            MyNewObject.indices(counter + 3) = n + i
            counter = counter + 4
        Next
        ReDim MyNewObject.Wirevertices(3 * (n + 2) - 1)
        ReDim MyNewObject.Wirecolors(3 * (n + 2) - 1)
        ReDim MyNewObject.Wireindices(2 * (n + 2 - 1) - 1)
        counter = 0
        ' The outline starts on the baseline under the first point, moved by lo along Y.
        MyNewObject.Wirevertices(counter) = x(0)
        MyNewObject.Wirevertices(counter + 1) = y(0) + lo
        MyNewObject.Wirevertices(counter + 2) = z(0)
        counter = counter + 3
        For i = 0 To n - 1
            MyNewObject.Wirevertices(counter) = x(i)
            MyNewObject.Wirevertices(counter + 1) = y(i) + scale * pypileres(i).Paxial + lo  'Wirey
            MyNewObject.Wirevertices(counter + 2) = z(i)
            counter = counter + 3
        Next
        ' The outline ends on the baseline under the last point.
        MyNewObject.Wirevertices(counter) = x(n - 1)
        MyNewObject.Wirevertices(counter + 1) = y(n - 1) + lo  'Wirey
        MyNewObject.Wirevertices(counter + 2) = z(n - 1)

        counter = 0

        For i = 0 To n
            MyNewObject.Wireindices(counter) = i
            MyNewObject.Wireindices(counter + 1) = i + 1
            counter = counter + 2
        Next
        ' Both the wire and the strip are drawn at opacity 0.5.
        MyNewObject.drawWireOpacity(0.5)
        MyNewObject.drawGraphicsOpacity(0.5)
    End Sub

End Module
