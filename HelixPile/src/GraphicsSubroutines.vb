' Turns per-node pile results into half-transparent filled diagrams drawn along the pile line
' given by the x, y, z coordinate arrays. renderPlotMQdxNonFEM reads flags in MyDrawMyResults and
' the axis type to choose the diagrams. It divides scaleL by the matching maximum in MySummary, so
' a node at that maximum is drawn scaleL away from the axis. It then hands off to one renderer per
' quantity. RenderPlotMx and RenderPlotMy each fill a GraphicsObjectInt with a row of n offset
' vertices and a row of n axis vertices, quads between the rows and a wire outline, and
' SetGraphicsIntColor colors both rows.
Partial Module GraphicsSubroutines


#Region "Helical Pile Results"

    ''' <summary>
    ''' lx counts the diagrams drawn, but every offset is lx * scaleL * (0), which is 0, so each
    ''' diagram starts from the same baseline.
    ''' </summary>
    Friend Sub renderPlotMQdxNonFEM(x, y, z, pypileres, scaleL, MyDrawMyResults, MySummary)

        Dim lx As Integer

        lx = 0

        Dim Mxmax As Double = 0


        'FILL diagrams:
        'moment

        If (MyDrawMyResults(8)) Then

            Mxmax = MySummary.Mmax
            ' When capacity is shown, the capacity maximum replaces Mmax, so the capacity plot and
            ' the moment plot share one scale.
            If (Show_CapacityM = True) Then Mxmax = MySummary.MmaxCAP

            ' Axis type 0 selects the X-direction plots; any other value selects the Y-direction
            ' plots.
            If (DrawHelicalPileResults.ShowYYaxisType = 0) Then

                If (Show_CapacityM) Then
                    ' The capacity plot is drawn in red before the moment fill, which then uses
                    ' the color from DrawResultsSettings(8).
                    RenderPlotMxCap(x, y, z, pypileres.PYpileRES,
                                    scaleL / Mxmax,
                                    lx * scaleL * (0), Color.Red) 'red for capacity plug left
                End If
                RenderPlotMx(x, y, z, pypileres.PYpileRES, scaleL / Mxmax,
                             lx * scaleL * (0),
                             DrawResultsSettings(8).MyFillBrush.Color)
                lx = lx + 1
            Else
                If (Show_CapacityM) Then
                    RenderPlotMyCap(x, y, z, pypileres.PYpileRES,
                                    scaleL / Mxmax,
                                    lx * scaleL * (0), Color.Red) 'red for capacity plug left
                End If
                RenderPlotMy(x, y, z, pypileres.PYpileRES,
                             scaleL / Mxmax,
                             lx * scaleL * (0),
                             DrawResultsSettings(8).MyFillBrush.Color)
                lx = lx + 1
            End If

        End If

        'SHEAR FORCES:
        If (MyDrawMyResults(9)) Then

            If (DrawHelicalPileResults.ShowYYaxisType = 0) Then
                RenderPlotQx(x, y, z, pypileres.PYpileRES,
                             scaleL / MySummary.Vmax,
                             lx * scaleL * (0),
                             DrawResultsSettings(9).MyFillBrush.Color)
                lx = lx + 1
            Else
                ' Unlike the other plots, the Y-direction shear plot reads PYpileRES3D rather than
                ' PYpileRES.
                RenderPlotQy(x, y, z, pypileres.PYpileRES3D,
                            scaleL / MySummary.Vmax,
                            lx * scaleL * (0),
                            DrawResultsSettings(9).MyFillBrush.Color)
                lx = lx + 1
            End If
        End If

        'DEFLECTION :
        If (MyDrawMyResults(10)) Then

            'DEFLECTION:
            If (DrawHelicalPileResults.ShowYYaxisType = 0) Then
                RenderPlotDx(x, y, z, pypileres.PYpileRES,
                             scaleL / MySummary.Dmax,
                             lx * scaleL * (0),
                             DrawResultsSettings(10).MyFillBrush.Color)
                lx = lx + 1
            Else
                RenderPlotDy(x, y, z, pypileres.PYpileRES,
                             scaleL / MySummary.Dmax,
                             lx * scaleL * (0),
                             DrawResultsSettings(10).MyFillBrush.Color)
                lx = lx + 1
            End If

        End If

        'AXIAL FORCES:

        If (MyDrawMyResults(42)) Then

            ' Both branches make the same call, so axial force is drawn the same way for either
            ' axis type. Its color comes from DrawResultsSettings(37), while its flag is
            ' MyDrawMyResults(42).
            If (DrawHelicalPileResults.ShowYYaxisType = 0) Then
                RenderPlotPaxialOnX(x, y, z, pypileres.PYpileRES,
                                    scaleL / MySummary.Pmax,
                                    lx * scaleL * (0),
                                    DrawResultsSettings(37).MyFillBrush.Color)
            Else
                RenderPlotPaxialOnX(x, y, z, pypileres.PYpileRES,
                                    scaleL / MySummary.Pmax,
                                    lx * scaleL * (0),
                                    DrawResultsSettings(37).MyFillBrush.Color)
            End If
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Writes 2n RGB triples, one for each vertex in the offset row and the axis row. Each channel
    ''' is scaled from 0–255 to 0–1, so R = 255 becomes 1.0. GR.colors must hold at least 6n
    ''' entries.
    ''' </summary>
    Public Sub SetGraphicsIntColor(ByRef GR As GraphicsObjectInt, ByRef n As Integer, ByRef MyColor As Color)

        Dim ci As Integer = 0
        For i As Integer = 0 To (n - 1)
            GR.colors(ci) = MyColor.R / 255.0
            GR.colors(ci + 1) = MyColor.G / 255.0
            GR.colors(ci + 2) = MyColor.B / 255.0
            ci = ci + 3
        Next
        For i As Integer = 0 To (n - 1)
            GR.colors(ci) = MyColor.R / 255.0
            GR.colors(ci + 1) = MyColor.G / 255.0
            GR.colors(ci + 2) = MyColor.B / 255.0
            ci = ci + 3
        Next
    End Sub

    ''' <summary>
    ''' n comes from x's upper bound, so y, z and pypileres must each hold at least n entries.
    ''' </summary>
    Friend Sub RenderPlotMx(ByVal x, ByVal y, ByVal z, ByVal pypileres, ByVal scale, ByVal Lo, ByVal MyColor)

        Dim n As Integer = (x.getupperbound(0) + 1)

        Dim GR As New GraphicsObjectInt
        ' The vertex array holds 2n vertices of 3 coordinates each: the offset row first, then the
        ' axis row.
        ReDim GR.colors(0 To 3 * n * 2 - 1)
        ReDim GR.vertices(0 To 3 * n * 2 - 1)
        ' Each quad needs 4 indices, and n nodes give n - 1 quads.
        ReDim GR.indices(0 To 4 * (n - 1) - 1)
        GR.renderingStyle = 0

        'add original coordinates:
        Dim ci As Integer = 0
        For i As Integer = 0 To n - 1
            ' Each node is offset in x by its moment times scale. For example, with scale = 2/40 =
            ' 0.05, a moment of 20 is drawn 1.0 unit from the axis.
            GR.vertices(ci) = x(i) + scale * pypileres(i).MTOP_XX + Lo
            GR.vertices(ci + 1) = y(i)
            GR.vertices(ci + 2) = z(i)
            ci = ci + 3
        Next
        'next z:
        For i As Integer = 0 To (n - 1)
            ' The axis row sits at index n + i, which the quad indices below depend on.
            GR.vertices(ci) = x(i) + Lo
            GR.vertices(ci + 1) = y(i)
            GR.vertices(ci + 2) = z(i)
            ci = ci + 3
        Next
        SetGraphicsIntColor(GR, n, MyColor)
        ci = 0
        ' Quad i joins i and i+1 on the offset row to n+i+1 and n+i on the axis row. For n = 3,
        ' quad 0 is 0, 1, 4, 3.
        For i As Integer = 0 To n - 2
            GR.indices(ci) = i
            GR.indices(ci + 1) = i + 1
            GR.indices(ci + 2) = n + i + 1
            GR.indices(ci + 3) = n + i
            ci = ci + 4
        Next

        'add wire objects for vertices in wireframe:drawWirePoint() drawWireLine()
        ReDim GR.Wirevertices(0 To 3 * (n + 2) - 1)
        ' Wirecolors is sized here but not filled in this routine.
        ReDim GR.Wirecolors(0 To 3 * (n + 2) - 1)
        ' The outline has n + 2 points and therefore n + 1 segments, each taking 2 indices.
        ReDim GR.Wireindices(0 To 2 * (n + 2 - 1) - 1)
        ci = 0
        ' The outline starts on the axis at the first node, runs through the n offset points, and
        ' ends on the axis at the last node. This closes the diagram at both ends.
        GR.Wirevertices(ci) = x(0) + Lo
        GR.Wirevertices(ci + 1) = y(0)
        GR.Wirevertices(ci + 2) = z(0)
        ci = ci + 3
        'DRAW LINE AT MOMENT LOCATION ONLY
        For i As Integer = 0 To n - 1
            GR.Wirevertices(ci) = x(i) + scale * pypileres(i).MTOP_XX + Lo
            GR.Wirevertices(ci + 1) = y(i)
            GR.Wirevertices(ci + 2) = z(i)
            ci = ci + 3
        Next
        'end on z:
        GR.Wirevertices(ci) = x(n - 1) + Lo
        GR.Wirevertices(ci + 1) = y(n - 1)
        GR.Wirevertices(ci + 2) = z(n - 1)
        'assign colors:
        'not needed
        'assign indices:
        ci = 0
        ' The loop runs 0 To n, which gives the n + 1 segments between consecutive points. For n =
        ' 3 they are 0-1, 1-2, 2-3 and 3-4.
        For i As Integer = 0 To n
            GR.Wireindices(ci) = i
            GR.Wireindices(ci + 1) = i + 1
            ci = ci + 2
        Next

        'transparent opacity:
        GR.drawWireOpacity(0.5)
        ' The fill and the outline are both drawn at half opacity.
        GR.drawGraphicsOpacity(0.5)

    End Sub

    ''' <summary>
    ''' Uses the same vertex, quad and outline layout as RenderPlotMx, but offsets along y using
    ''' MTOP_yy, with lo added to y on both rows. x is left unchanged.
    ''' </summary>
    Friend Sub RenderPlotMy(ByVal x, ByVal y, ByVal z, ByVal pypileres, ByVal scale, ByVal lo, ByVal MyColor)

        Dim n As Integer = (x.getupperbound(0) + 1)

        Dim GR As New GraphicsObjectInt
        ReDim GR.colors(0 To 3 * n * 2 - 1)
        ReDim GR.vertices(0 To 3 * n * 2 - 1)
        ReDim GR.indices(0 To 4 * (n - 1) - 1)
        GR.renderingStyle = 0

        'add original coordinates:
        Dim ci As Integer = 0
        For i As Integer = 0 To n - 1
            GR.vertices(ci) = x(i)
            ' The offset row is at y + scale * MTOP_yy + lo. For example, a scale of 0.05 and a
            ' moment of 20 give a 1.0-unit shift.
            GR.vertices(ci + 1) = y(i) + scale * pypileres(i).MTOP_yy + lo
            GR.vertices(ci + 2) = z(i)
            ci = ci + 3
        Next
        'next z:
        For i As Integer = 0 To (n - 1)
            GR.vertices(ci) = x(i)
            GR.vertices(ci + 1) = y(i) + lo
            GR.vertices(ci + 2) = z(i)
            ci = ci + 3
        Next
        SetGraphicsIntColor(GR, n, MyColor)
        ci = 0
        For i As Integer = 0 To n - 2
            GR.indices(ci) = i
            GR.indices(ci + 1) = i + 1
            GR.indices(ci + 2) = n + i + 1
            GR.indices(ci + 3) = n + i
            ci = ci + 4
        Next

        'add wire objects for vertices in wireframe:drawWirePoint() drawWireLine()
        ReDim GR.Wirevertices(0 To 3 * (n + 2) - 1)
        ReDim GR.Wirecolors(0 To 3 * (n + 2) - 1)
        ReDim GR.Wireindices(0 To 2 * (n + 2 - 1) - 1)
        ci = 0
        ' The outline starts and ends on the shifted axis (y + lo), matching the axis row of the
        ' fill.
        GR.Wirevertices(ci) = x(0)
        GR.Wirevertices(ci + 1) = y(0) + lo
        GR.Wirevertices(ci + 2) = z(0)
        ci = ci + 3
        'DRAW LINE AT MOMENT LOCATION ONLY
        For i As Integer = 0 To n - 1
            GR.Wirevertices(ci) = x(i)
            GR.Wirevertices(ci + 1) = y(i) + scale * pypileres(i).MTOP_yy + lo
            GR.Wirevertices(ci + 2) = z(i)
            ci = ci + 3
        Next
        'end on z:
        GR.Wirevertices(ci) = x(n - 1)
        GR.Wirevertices(ci + 1) = y(n - 1) + lo
        GR.Wirevertices(ci + 2) = z(n - 1)
        'assign colors:
        'not needed
        'assign indices:
        ci = 0
        ' The loop runs 0 To n, joining the n + 2 outline points with n + 1 segments.
        For i As Integer = 0 To n
            GR.Wireindices(ci) = i
            GR.Wireindices(ci + 1) = i + 1
            ci = ci + 2
        Next

        'transparent opacity:
        GR.drawWireOpacity(0.5)
        ' The fill and the outline are drawn at half opacity, as in RenderPlotMx.
        GR.drawGraphicsOpacity(0.5)

    End Sub

End Module
