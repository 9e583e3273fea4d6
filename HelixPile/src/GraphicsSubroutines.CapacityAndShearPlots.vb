' Draws pile result diagrams as see-through bands beside the pile. Each routine takes matching
' point arrays x, y, z and a results array. It builds a GraphicsObjectInt with a filled strip
' between a baseline and a curve: the baseline is the points shifted by lo along one axis, and the
' curve is the same points moved further by scale times one result value. It adds a wire outline
' along that curve and draws both at opacity 0.5. RenderPlotMxCap and RenderPlotQx shift along x,
' while RenderPlotMyCap and RenderPlotQy shift along y; every routine needs at least one point and
' as many results as points.
Partial Module GraphicsSubroutines

    ''' <summary>
    ''' Vertex layout: the first tcapnum vertices are the displaced curve and the next tcapnum are
    ''' the baseline, so vertex tcapnum + i sits beside vertex i.
    ''' </summary>
    Friend Sub RenderPlotMxCap(x, y, z, pypileres, scale, Lo, MyColor)
        ' The parameters have no types, so GetUpperBound, the indexing and the result fields are
        ' bound at run time; tcapnum is the point count, upper bound plus one.
        Dim tcapnum As Integer = x.getupperbound(0) + 1
        Dim GRBap As GraphicsObjectInt = New GraphicsObjectInt
        ' colors and vertices hold three floats for each of the 2 * tcapnum vertices, and indices
        ' holds four per quad, with one quad for each gap between neighbouring points.
        GRBap.colors = New Single(3 * tcapnum * 2 - 1) {}
        GRBap.vertices = New Single(3 * tcapnum * 2 - 1) {}
        GRBap.indices = New Integer(4 * (tcapnum - 1) - 1) {}
        GRBap.renderingStyle = 0

        ' Ik starts at -1 so the first write lands on index 0; it then advances by 3 per vertex.
        Dim Ik As Integer = -1
        For i = 0 To tcapnum - 1 'upper points
            GRBap.vertices(Ik + 1) = x(i) + scale * pypileres(i).McapXX + Lo
            ' The fill is lifted 0.01 in y while the wire below is not, so fill and outline do not
            ' lie in exactly the same plane.
            GRBap.vertices(Ik + 2) = y(i) + 0.01
            GRBap.vertices(Ik + 3) = z(i)
            Ik = Ik + 3
        Next

        For i = 0 To tcapnum - 1 'lower points
            GRBap.vertices(Ik + 1) = x(i) + Lo
            GRBap.vertices(Ik + 2) = y(i) + 0.01
            GRBap.vertices(Ik + 3) = z(i)
            Ik = Ik + 3
        Next

        SetGraphicsIntColor(GRBap, tcapnum, MyColor)

        Ik = -1
        ' Each quad runs upper i, upper i+1, lower i+1, lower i, going round its edge; with
        ' tcapnum = 3 the indices are 0,1,4,3 and 1,2,5,4. With one point the loop runs zero times
        ' and indices stays empty.
        For i = 0 To tcapnum - 2
            GRBap.indices(Ik + 1) = i
            GRBap.indices(Ik + 2) = i + 1
            GRBap.indices(Ik + 3) = tcapnum + i + 1
            GRBap.indices(Ik + 4) = tcapnum + i

            Ik = Ik + 4
        Next

        'wires
        GRBap.Wirevertices = New Single(3 * (tcapnum + 2) - 1) {}
        GRBap.Wirecolors = New Single(3 * (tcapnum + 2) - 1) {}
        GRBap.Wireindices = New Integer(2 * ((tcapnum + 2) - 1) - 1) {}
        ' The outline has tcapnum + 2 vertices: the first baseline point, every displaced point,
        ' then the last baseline point, so it leaves the baseline, follows the curve and returns.
        Ik = 0
        GRBap.Wirevertices(Ik) = x(0) + Lo
        GRBap.Wirevertices(Ik + 1) = y(0)
        GRBap.Wirevertices(Ik + 2) = z(0)
        Ik = Ik + 3

        For i = 0 To tcapnum - 1
            GRBap.Wirevertices(Ik) = x(i) + scale * pypileres(i).McapXX + Lo
            GRBap.Wirevertices(Ik + 1) = y(i)
            GRBap.Wirevertices(Ik + 2) = z(i)
            Ik = Ik + 3
        Next

        GRBap.Wirevertices(Ik) = x(tcapnum - 1) + Lo
        GRBap.Wirevertices(Ik + 1) = y(tcapnum - 1)
        GRBap.Wirevertices(Ik + 2) = z(tcapnum - 1)

        Ik = 0

        ' Segment i joins wire vertex i to i + 1, giving tcapnum + 1 segments; with tcapnum = 3
        ' that is 0-1, 1-2, 2-3, 3-4, filling all eight Wireindices slots.
        For i = 0 To tcapnum
            GRBap.Wireindices(Ik) = i
            GRBap.Wireindices(Ik + 1) = i + 1
            Ik = Ik + 2
        Next
        ' The wire is drawn before the fill, both at half opacity.
        GRBap.drawWireOpacity(0.5)
        GRBap.drawGraphicsOpacity(0.5)
    End Sub

    ''' <summary>
    ''' Same construction as RenderPlotMxCap, but McapYY moves points along y, and lo shifts the
    ''' baseline along y instead of x.
    ''' </summary>
    Friend Sub RenderPlotMyCap(x, y, z, pypileres, scale, lo, MyColor)

        Dim tcapnum As Integer = x.getupperbound(0) + 1
        Dim GRBap As GraphicsObjectInt = New GraphicsObjectInt
        GRBap.colors = New Single(3 * tcapnum * 2 - 1) {}
        GRBap.vertices = New Single(3 * tcapnum * 2 - 1) {}
        GRBap.indices = New Integer(4 * (tcapnum - 1) - 1) {}
        GRBap.renderingStyle = 0

        Dim Ik As Integer = -1
        For i = 0 To tcapnum - 1 'upper points
            ' Both upper and lower fill vertices move 0.01 toward negative x, while the wire
            ' vertices below keep the plain x.
            GRBap.vertices(Ik + 1) = x(i) - 0.01
            GRBap.vertices(Ik + 2) = y(i) + scale * pypileres(i).McapYY + lo
            GRBap.vertices(Ik + 3) = z(i)
            Ik = Ik + 3
        Next

        For i = 0 To tcapnum - 1 'lower points
            GRBap.vertices(Ik + 1) = x(i) - 0.01
            GRBap.vertices(Ik + 2) = y(i) + lo
            GRBap.vertices(Ik + 3) = z(i)
            Ik = Ik + 3
        Next

        SetGraphicsIntColor(GRBap, tcapnum, MyColor)

        Ik = -1
        For i = 0 To tcapnum - 2
            GRBap.indices(Ik + 1) = i
            GRBap.indices(Ik + 2) = i + 1
            GRBap.indices(Ik + 3) = tcapnum + i + 1
            GRBap.indices(Ik + 4) = tcapnum + i

            Ik = Ik + 4
        Next

        'wires
        GRBap.Wirevertices = New Single(3 * (tcapnum + 2) - 1) {}
        GRBap.Wirecolors = New Single(3 * (tcapnum + 2) - 1) {}
        GRBap.Wireindices = New Integer(2 * ((tcapnum + 2) - 1) - 1) {}
        Ik = 0
        ' The wire's first and last points sit on the baseline y + lo, which matches the fill's
        ' lower edge apart from the 0.01 x shift.
        GRBap.Wirevertices(Ik) = x(0)
        GRBap.Wirevertices(Ik + 1) = y(0) + lo
        GRBap.Wirevertices(Ik + 2) = z(0)

        Ik = Ik + 3

        For i = 0 To tcapnum - 1
            GRBap.Wirevertices(Ik) = x(i)
            GRBap.Wirevertices(Ik + 1) = y(i) + scale * pypileres(i).McapYY + lo
            GRBap.Wirevertices(Ik + 2) = z(i)
            Ik = Ik + 3
        Next

        GRBap.Wirevertices(Ik) = x(tcapnum - 1)
        GRBap.Wirevertices(Ik + 1) = y(tcapnum - 1) + lo
        GRBap.Wirevertices(Ik + 2) = z(tcapnum - 1)

        Ik = 0

        For i = 0 To tcapnum
            GRBap.Wireindices(Ik) = i
            GRBap.Wireindices(Ik + 1) = i + 1
            Ik = Ik + 2
        Next
        GRBap.drawWireOpacity(0.5)
        GRBap.drawGraphicsOpacity(0.5)

    End Sub

    ''' <summary>
    ''' Same layout as RenderPlotMxCap using VTOP_XX, except that neither fill nor wire gets the
    ''' 0.01 offset, so both lie on the points' own y.
    ''' </summary>
    Friend Sub RenderPlotQx(x, y, z, pypileres, scale, lo, MyColor)

        Dim tcapnum As Integer = x.getupperbound(0) + 1

        Dim GRBap As GraphicsObjectInt = New GraphicsObjectInt
        GRBap.colors = New Single(3 * tcapnum * 2 - 1) {}
        GRBap.vertices = New Single(3 * tcapnum * 2 - 1) {}
        GRBap.indices = New Integer(4 * (tcapnum - 1) - 1) {}
        GRBap.renderingStyle = 0

        Dim Ik As Integer = -1
        For i = 0 To tcapnum - 1 'upper points
            ' Example: with scale = 2, VTOP_XX = 0.5 and lo = 1, a point at x = 3 gives an upper
            ' vertex at x = 5 and a baseline vertex at x = 4.
            GRBap.vertices(Ik + 1) = x(i) + scale * pypileres(i).VTOP_XX + lo
            GRBap.vertices(Ik + 2) = y(i)
            GRBap.vertices(Ik + 3) = z(i)
            Ik = Ik + 3
        Next

        For i = 0 To tcapnum - 1 'lower points
            GRBap.vertices(Ik + 1) = x(i) + lo
            GRBap.vertices(Ik + 2) = y(i)
            GRBap.vertices(Ik + 3) = z(i)
            Ik = Ik + 3
        Next

        SetGraphicsIntColor(GRBap, tcapnum, MyColor)

        Ik = -1
        ' The quad order matches the other routines, so all four strips share the same vertex
        ' numbering.
        For i = 0 To tcapnum - 2
            GRBap.indices(Ik + 1) = i
            GRBap.indices(Ik + 2) = i + 1
            GRBap.indices(Ik + 3) = tcapnum + i + 1
            GRBap.indices(Ik + 4) = tcapnum + i


            Ik = Ik + 4
        Next
        'wires
        GRBap.Wirevertices = New Single(3 * (tcapnum + 2) - 1) {}
        GRBap.Wirecolors = New Single(3 * (tcapnum + 2) - 1) {}
        GRBap.Wireindices = New Integer(2 * ((tcapnum + 2) - 1) - 1) {}
        Ik = 0
        GRBap.Wirevertices(Ik) = x(0) + lo
        GRBap.Wirevertices(Ik + 1) = y(0)
        GRBap.Wirevertices(Ik + 2) = z(0)
        Ik = Ik + 3

        For i = 0 To tcapnum - 1
            GRBap.Wirevertices(Ik) = x(i) + scale * pypileres(i).VTOP_XX + lo
            GRBap.Wirevertices(Ik + 1) = y(i)
            GRBap.Wirevertices(Ik + 2) = z(i)
            Ik = Ik + 3
        Next

        GRBap.Wirevertices(Ik) = x(tcapnum - 1) + lo
        GRBap.Wirevertices(Ik + 1) = y(tcapnum - 1)
        GRBap.Wirevertices(Ik + 2) = z(tcapnum - 1)

        Ik = 0

        For i = 0 To tcapnum
            GRBap.Wireindices(Ik) = i
            GRBap.Wireindices(Ik + 1) = i + 1
            Ik = Ik + 2
        Next
        GRBap.drawWireOpacity(0.5)
        GRBap.drawGraphicsOpacity(0.5)

    End Sub
    ''' <summary>
    ''' Mirror of RenderPlotQx along y using VTOP_yy, again without any 0.01 offset.
    ''' </summary>
    Friend Sub RenderPlotQy(x, y, z, pypileres, scale, lo, MyColor)
        Dim tcapnum As Integer = x.getupperbound(0) + 1

        Dim GRBap As GraphicsObjectInt = New GraphicsObjectInt
        GRBap.colors = New Single(3 * tcapnum * 2 - 1) {}
        GRBap.vertices = New Single(3 * tcapnum * 2 - 1) {}
        GRBap.indices = New Integer(4 * (tcapnum - 1) - 1) {}
        GRBap.renderingStyle = 0

        Dim Ik As Integer = -1
        For i = 0 To tcapnum - 1 'upper points
            GRBap.vertices(Ik + 1) = x(i)
            ' A zero VTOP_yy puts the upper vertex on the baseline, which gives a quad with no
            ' height at that point rather than a gap.
            GRBap.vertices(Ik + 2) = y(i) + scale * pypileres(i).VTOP_yy + lo
            GRBap.vertices(Ik + 3) = z(i)
            Ik = Ik + 3
        Next

        For i = 0 To tcapnum - 1 'lower points
            GRBap.vertices(Ik + 1) = x(i)
            GRBap.vertices(Ik + 2) = y(i) + lo
            GRBap.vertices(Ik + 3) = z(i)
            Ik = Ik + 3
        Next

        SetGraphicsIntColor(GRBap, tcapnum, MyColor)

        Ik = -1
        For i = 0 To tcapnum - 2
            GRBap.indices(Ik + 1) = i
            GRBap.indices(Ik + 2) = i + 1
            GRBap.indices(Ik + 3) = tcapnum + i + 1
            GRBap.indices(Ik + 4) = tcapnum + i
            Ik = Ik + 4
        Next

        'wires
        GRBap.Wirevertices = New Single(3 * (tcapnum + 2) - 1) {}
        GRBap.Wirecolors = New Single(3 * (tcapnum + 2) - 1) {}
        GRBap.Wireindices = New Integer(2 * ((tcapnum + 2) - 1) - 1) {}
        Ik = 0
        GRBap.Wirevertices(Ik) = x(0)
        GRBap.Wirevertices(Ik + 1) = y(0) + lo
        GRBap.Wirevertices(Ik + 2) = z(0)

        Ik = Ik + 3

        ' Like the fill loop, this reads pypileres(i) for every point, so a results collection
        ' shorter than x makes the indexing fail.
        For i = 0 To tcapnum - 1
            GRBap.Wirevertices(Ik) = x(i)
            GRBap.Wirevertices(Ik + 1) = y(i) + scale * pypileres(i).VTOP_yy + lo
            GRBap.Wirevertices(Ik + 2) = z(i)
            Ik = Ik + 3
        Next

        GRBap.Wirevertices(Ik) = x(tcapnum - 1)
        GRBap.Wirevertices(Ik + 1) = y(tcapnum - 1) + lo
        GRBap.Wirevertices(Ik + 2) = z(tcapnum - 1)

        Ik = 0

        For i = 0 To tcapnum
            GRBap.Wireindices(Ik) = i
            GRBap.Wireindices(Ik + 1) = i + 1
            Ik = Ik + 2
        Next
        GRBap.drawWireOpacity(0.5)
        GRBap.drawGraphicsOpacity(0.5)

    End Sub

End Module
