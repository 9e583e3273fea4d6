' Describes a single-cell trapezoidal box section: a top flange with overhangs, two sloped webs
' and a narrower bottom flange, all set by a few dimensions. Each constructor, load,
' reloadproperties and both interpolation methods first derive the horizontal web width hw and the
' offset Hh. They then call calcProperties, which builds an outer outline and an inner void as
' polygons to get area, inertias, torsional constant and mass. The same twelve corner points,
' eight outer and four inner in one fixed order, drive the 2D picture and the 3D vertex, index and
' color arrays, so the num* counts and every index method depend on that order. save and load
' exchange one space-separated line whose field order must stay matched.
Imports System.Numerics
Imports DxMath
Imports DeepEx
Imports DeepEx.Solver4SRF

Public Class BoxSection


    ''' <summary>
    ''' Reused by every Draw2DSection call and redefined against the given picture box each time.
    ''' </summary>
    Private sectionGraphics As New graphics2dLORNETIA

    Public type As String = "boxSection"
    Public w1 As Double
    Public wo As Double
    Public H As Double
    Public tfu As Double
    Public tfb As Double
    Public tw As Double
    ''' <summary>
    ''' Horizontal width of a sloped web whose normal thickness is tw: tw·√(dx²+dy²)/dy, where dx =
    ''' w1/2 − wb − wo/2 and dy = H − tfu − tfb, i.e. tw divided by the cosine of the web's angle
    ''' from vertical.
    ''' </summary>
    Public hw As Double
    Public hiw As Double
    Public internalWebs As Integer
    Public wb As Double
    Public tilt As Double
    ''' <summary>
    ''' Horizontal distance the inner web face moves over the bottom-flange thickness, tfb·dx/dy,
    ''' with dx and dy as for hw.
    ''' </summary>
    Private Hh As Double
    Public material As Elastic
    Public name As String
    Public A As Double   ' area
    Public Iy As Double   ' moment of inertia about local y
    Public Iz As Double   ' moment of inertia about local z

    Public E As Double
    Public G As Double
    Public J As Double   ' torsional constant
    Public mass As Double  ' mass
    ''' <summary>
    ''' These counts equal the lengths of the arrays from SectionVertices (12 vertices × 3 = 36
    ''' floats), SectionIndices, SideIndices, WireIndices and WireSideIndices, and must change
    ''' together with them.
    ''' </summary>
    Public numVertex As Integer = 36
    Public numIndices As Integer = 16
    Public numSideNdices As Integer = 48
    Public numWireIndices As Integer = 24
    Public numWireSideIndices As Integer = 24

    ''' <summary>
    ''' Parameters are untyped, so they arrive as Object and are converted on assignment;
    ''' internalwebs and hiw default to 0.
    ''' </summary>
    Public Sub New(name, material, w1, wo, H, tfu, tfb, tw, wb, tilt, Optional internalwebs = 0, Optional hiw = 0)
        Me.name = name
        Me.material = material
        Me.w1 = w1
        Me.wo = wo
        Me.H = H
        Me.tfu = tfu
        Me.tfb = tfb
        Me.tw = tw
        Me.wb = wb
        Me.tilt = tilt
        Me.internalWebs = internalwebs
        Me.hiw = hiw
        ' dy = H − tfu − tfb must be positive; at zero these Double divisions yield Infinity or
        ' NaN rather than raising an error.
        Me.hw = tw * Math.Sqrt((w1 / 2 - wb - wo / 2) ^ 2 + (H - tfu - tfb) ^ 2) / (H - tfu - tfb)
        Me.Hh = tfb * (w1 / 2 - wb - wo / 2) / (H - tfu - tfb)
        calcProperties()


    End Sub

    ''' <summary>
    ''' Call after setting dimension fields directly, otherwise hw, Hh and the section properties
    ''' keep their old values.
    ''' </summary>
    Public Sub reloadproperties()
        Me.hw = tw * Math.Sqrt((w1 / 2 - wb - wo / 2) ^ 2 + (H - tfu - tfb) ^ 2) / (H - tfu - tfb)
        Me.Hh = tfb * (w1 / 2 - wb - wo / 2) / (H - tfu - tfb)
        calcProperties()
    End Sub
    Public Sub New()
        name = "DefaultSection"
        material = New Elastic(29000000, 11400000, 2.5)
        w1 = 6
        wo = 2
        H = 1.2
        tfu = 0.1
        tfb = 0.1
        tw = 0.1
        wb = 1.0
        tilt = 0
        internalWebs = 0
        hiw = 0.0
        ' With these defaults dx = 3 − 1 − 1 = 1 and dy = 1.0, so hw = 0.1·√2 ≈ 0.1414 and Hh =
        ' 0.1.
        Me.hw = tw * Math.Sqrt((w1 / 2 - wb - wo / 2) ^ 2 + (H - tfu - tfb) ^ 2) / (H - tfu - tfb)
        Me.Hh = tfb * (w1 / 2 - wb - wo / 2) / (H - tfu - tfb)
        calcProperties()
    End Sub

    ''' <summary>
    ''' Same outline as New() but with 0.4 thicknesses, so dy = 1.2 − 0.8 = 0.4.
    ''' </summary>
    Public Sub New(name)
        Me.name = name
        material = New Elastic(29000000, 11400000, 2.5)
        w1 = 6
        wo = 2
        H = 1.2
        tfu = 0.4
        tfb = 0.4

        tw = 0.4
        wb = 1.0
        tilt = 0
        internalWebs = 0
        hiw = 0.0
        Me.hw = tw * Math.Sqrt((w1 / 2 - wb - wo / 2) ^ 2 + (H - tfu - tfb) ^ 2) / (H - tfu - tfb)
        Me.Hh = tfb * (w1 / 2 - wb - wo / 2) / (H - tfu - tfb)
        calcProperties()
    End Sub

    ''' <summary>
    ''' Goes through the full constructor, so hw, Hh and the properties are recomputed rather than
    ''' copied; the name stays the same.
    ''' </summary>
    Public Function CopyMe()
        Return New BoxSection(name, Me.material, w1, wo, H, tfu, tfb, tw, wb, tilt, internalWebs, hiw)
    End Function
    ''' <summary>
    ''' Expects the tokens written by save: index 0 is the tag, 1 the name (not read here), 2–11 the
    ''' dimensions and 12–14 E, G and rho.
    ''' </summary>
    Public Sub load(words() As Object)

        w1 = words(2)
        wo = words(3)
        H = words(4)
        tfu = words(5)
        tfb = words(6)
        tw = words(7)
        wb = words(8)
        tilt = words(9)
        internalWebs = words(10)
        hiw = words(11)
        material = New Elastic(words(12), words(13), words(14))
        Me.hw = tw * Math.Sqrt((w1 / 2 - wb - wo / 2) ^ 2 + (H - tfu - tfb) ^ 2) / (H - tfu - tfb)
        Me.Hh = tfb * (w1 / 2 - wb - wo / 2) / (H - tfu - tfb)
        calcProperties()
    End Sub

    ''' <summary>
    ''' Writes to file number 1, which the caller must already have open for output; the field order
    ''' must match what load reads.
    ''' </summary>
    Public Sub save()
        PrintLine(1, "BoxSection " & name & " " & w1 & " " & wo & " " & H & " " & tfu & " " & tfb & " " & tw & " " & wb & " " & tilt & " " & internalWebs & " " & hiw & " " & Me.material.E & " " & Me.material.G & " " & material.rho)
    End Sub

    ''' <summary>
    ''' Origin is the top centre of the section with depth going negative; the outer outline repeats
    ''' its first point at the end to close it.
    ''' </summary>
    Public Sub calcProperties()
        Dim section As New PolygonalSection
        Dim poly1 As New polygon(1)
        poly1.addPoint(New point2d(-w1 / 2, 0))
        poly1.addPoint(New point2d(w1 / 2, 0))
        poly1.addPoint(New point2d(w1 / 2, -tfu))
        poly1.addPoint(New point2d(w1 / 2 - wb, -tfu))
        poly1.addPoint(New point2d(wo / 2, -H))
        poly1.addPoint(New point2d(-wo / 2, -H))
        poly1.addPoint(New point2d(-w1 / 2 + wb, -tfu))
        poly1.addPoint(New point2d(-w1 / 2, -tfu))
        poly1.addPoint(New point2d(-w1 / 2, 0))

        ' The void follows the inner faces of both webs: top corners lie hw inside the outer web
        ' tops at depth tfu, bottom corners at depth H − tfb shifted back by Hh along the slope.
        ' Defaults give bottom x = ±(1 − 0.1414 + 0.1) = ±0.9586. It is built with the opposite
        ' sign argument to poly1.
        Dim poly2 As New polygon(-1)
        poly2.addPoint(New point2d(-w1 / 2 + wb + hw, -tfu))
        poly2.addPoint(New point2d(w1 / 2 - wb - hw, -tfu))
        poly2.addPoint(New point2d(wo / 2 - hw + Hh, -H + tfb))
        poly2.addPoint(New point2d(-wo / 2 + hw - Hh, -H + tfb))
        poly2.addPoint(New point2d(-w1 / 2 + wb + hw, -tfu))

        section.addPolygon(poly1)
        section.addPolygon(poly2)


        A = section.calcA()
        Iy = section.calIx
        Iz = section.calIz
        J = section.calJ()
        E = Me.material.E
        G = Me.material.G
        ' mass is A times the material's rho, with no length factor.
        mass = A * material.rho
    End Sub



    Public Sub Draw2DSection(ByRef illustration As PictureBox, ByRef graphics As System.Drawing.Graphics)
        sectionGraphics.define(illustration, illustration.BackColor, False, 0)
        sectionGraphics.clearBackGround()

        Dim pencontur As New Pen(Brushes.Black, 0.1)
        Dim penfill As New Pen(Brushes.DimGray, 1)

        Dim factor As Single

        ' Fits the larger-ratio dimension to 90% of the picture, e.g. a 300×120 picture with w1 =
        ' 6 and H = 1.2 gives min(50, 100)·0.9 = 45.
        factor = 0.9 * Math.Min(sectionGraphics.width / w1, sectionGraphics.height / H)
        Dim vertex(7) As pointLornetia
        ' Same outline as calcProperties but raised by H/2 so the section spans H/2 to −H/2,
        ' centred vertically on the drawing origin.
        vertex(0) = New pointLornetia(-w1 / 2, +H / 2, 0, 0)
        vertex(1) = New pointLornetia(w1 / 2, +H / 2, 0, 0)
        vertex(2) = New pointLornetia(w1 / 2, -tfu + H / 2, 0, 0)
        vertex(3) = New pointLornetia(w1 / 2 - wb, -tfu + H / 2, 0, 0)
        vertex(4) = New pointLornetia(wo / 2, -H + H / 2, 0, 0)
        vertex(5) = New pointLornetia(-wo / 2, -H + H / 2, 0, 0)
        vertex(6) = New pointLornetia(-w1 / 2 + wb, -tfu + H / 2, 0, 0)
        vertex(7) = New pointLornetia(-w1 / 2, -tfu + H / 2, 0, 0)
        sectionGraphics.drawFillPolygon(pencontur, Brushes.LightGray, vertex, factor, 0, 0)
        Dim vertex2(3) As pointLornetia
        vertex2(0) = New pointLornetia(-w1 / 2 + wb + hw, -tfu + H / 2, 0, 0)
        vertex2(1) = New pointLornetia(w1 / 2 - wb - hw, -tfu + H / 2, 0, 0)
        vertex2(2) = New pointLornetia(wo / 2 - hw + Hh, -H + tfb + H / 2, 0, 0)
        vertex2(3) = New pointLornetia(-wo / 2 + hw - Hh, -H + tfb + H / 2, 0, 0)
        ' The void is painted over the filled outline in the picture's background colour, so the
        ' two drawFillPolygon calls must stay in this order.
        Dim voidBrush As New SolidBrush(illustration.BackColor)
        sectionGraphics.drawFillPolygon(pencontur, voidBrush, vertex2, factor, 0, 0)
        sectionGraphics.RenderInPicture(graphics)
        voidBrush.Dispose()
        penfill.Dispose()
        pencontur.Dispose()
    End Sub

    ''' <summary>
    ''' vertexId is the buffer index of this section's first vertex. Side indices are built only
    ''' when connectWithPrevious because they point to vertexId − 12, so the previous section's 12
    ''' vertices must come directly before.
    ''' </summary>
    Public Function DrawSection(xc, yc, zc, vertexId, connectWithPrevious, thetax, thetay, thetaz)
        Dim sectionGraphicStorage As New SectionGraphicsStorage
        sectionGraphicStorage.Sectionvertices = SectionVertices(xc, yc, zc, thetax, thetay, thetaz)
        sectionGraphicStorage.Sectionindices = SectionIndices(vertexId)
        sectionGraphicStorage.Sectioncolors = SectionColors()

        sectionGraphicStorage.Wireindices = WireIndices(vertexId)
        sectionGraphicStorage.Wirecolors = WireColors()

        If connectWithPrevious Then
            sectionGraphicStorage.SideIndices = SideIndices(vertexId)
            sectionGraphicStorage.WireSideIndices = WireSideIndices(vertexId)
        End If

        Return sectionGraphicStorage

    End Function

    Public Function SectionVertices(xc, yc, zc, Optional thetax = 0, Optional thetay = 0, Optional thetaz = 0)


        ' The section lies in the plane x = xc, with width along y and depth running down z from
        ' the top at zc. Vertices 0–7 are the outer outline and 8–11 the void, in calcProperties
        ' order without the closing point.
        Dim vertex() As Single = {
        +xc, yc - w1 / 2, zc,
        +xc, yc + w1 / 2, zc,
        +xc, yc + w1 / 2, zc - tfu,
        +xc, yc + w1 / 2 - wb, zc - tfu,
        +xc, yc + wo / 2, zc - H,
        +xc, yc - wo / 2, zc - H,
        +xc, yc - w1 / 2 + wb, zc - tfu,
        +xc, yc - w1 / 2, zc - tfu,
        +xc, yc - w1 / 2 + wb + hw, zc - tfu,
        +xc, yc + w1 / 2 - wb - hw, zc - tfu,
        +xc, yc + wo / 2 - hw + Hh, zc - H + tfb,
        +xc, yc - wo / 2 + hw - Hh, zc - H + tfb}


        ' Twelve vertices; vertex i (1-based) occupies elements 3(i−1) to 3(i−1)+2, e.g. vertex 5
        ' is elements 12–14.
        Dim maxV As Double = vertex.Count / 3


        For i = 1 To maxV

            ' Rotates about the section's own reference point (xc, yc, zc); nothing else here
            ' writes back into the array, so the rotation reaches the result only through these
            ' arguments.
            RotatePointLORNETIA(vertex(3 * (i - 1)), vertex(3 * (i - 1) + 1), vertex(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)

        Next

        Return vertex
    End Function

    Public Function SectionIndices(vertexId)
        ' Reads as four quads of four indices: 0-7-2-1 is the top flange with overhangs, 6-5-11-8
        ' the left web, 9-10-4-3 the right web and 11-5-4-10 the bottom flange.
        Dim index() As Integer = {
            0 + vertexId, 7 + vertexId, 2 + vertexId,
            1 + vertexId, 6 + vertexId, 5 + vertexId,
            11 + vertexId, 8 + vertexId, 9 + vertexId,
            10 + vertexId, 4 + vertexId, 3 + vertexId,
             11 + vertexId, 5 + vertexId, 4 + vertexId, 10 + vertexId}
        Return index
    End Function

    Public Function SectionColors()
        ' One gray RGB triple per vertex, 0.9 − i/12·0.6, darkening from 0.85 at vertex 0 to 0.3
        ' at vertex 11.
        Dim color(3 * 12 - 1) As Single


        For i = 1 To 12
            color(3 * i - 3) = 0.9 - i / 12 * 0.6
            color(3 * i - 2) = 0.9 - i / 12 * 0.6
            color(3 * i - 1) = 0.9 - i / 12 * 0.6
        Next
        Return color
    End Function

    Public Function SideIndices(vertexId)
        Dim verticesPerSection As Integer = 12

        ' Twelve quads, each joining edge (k, k+1) of this section to the same edge 12 vertices
        ' back; the outer ring wraps 7→0 and the void ring 11→8. With vertexId = 24 the first quad
        ' is 24, 25, 13, 12.
        Dim index() As Integer = {
            vertexId, 1 + vertexId, 1 + vertexId - verticesPerSection, vertexId - verticesPerSection,
            1 + vertexId, 2 + vertexId, 2 + vertexId - verticesPerSection, 1 + vertexId - verticesPerSection,
            2 + vertexId, 3 + vertexId, 3 + vertexId - verticesPerSection, 2 + vertexId - verticesPerSection,
            3 + vertexId, 4 + vertexId, 4 + vertexId - verticesPerSection, 3 + vertexId - verticesPerSection,
            4 + vertexId, 5 + vertexId, 5 + vertexId - verticesPerSection, 4 + vertexId - verticesPerSection,
            5 + vertexId, 6 + vertexId, 6 + vertexId - verticesPerSection, 5 + vertexId - verticesPerSection,
            6 + vertexId, 7 + vertexId, 7 + vertexId - verticesPerSection, 6 + vertexId - verticesPerSection,
            7 + vertexId, 0 + vertexId, 0 + vertexId - verticesPerSection, 7 + vertexId - verticesPerSection,
            8 + vertexId, 9 + vertexId, 9 + vertexId - verticesPerSection, 8 + vertexId - verticesPerSection,
            9 + vertexId, 10 + vertexId, 10 + vertexId - verticesPerSection, 9 + vertexId - verticesPerSection,
            10 + vertexId, 11 + vertexId, 11 + vertexId - verticesPerSection, 10 + vertexId - verticesPerSection,
            11 + vertexId, 8 + vertexId,  8 + vertexId - verticesPerSection,  11 + vertexId - verticesPerSection}
        Return index
    End Function

    Public Function WireIndices(vertexId)
        ' Twelve segments tracing the outer ring 0–7 and the void ring 8–11, each ring closed back
        ' to its first vertex.
        Dim index() As Integer = {
            0 + vertexId, 1 + vertexId,
            1 + vertexId, 2 + vertexId,
            2 + vertexId, 3 + vertexId,
            3 + vertexId, 4 + vertexId,
            4 + vertexId, 5 + vertexId,
            5 + vertexId, 6 + vertexId,
            6 + vertexId, 7 + vertexId,
            7 + vertexId, 0 + vertexId,
            8 + vertexId, 9 + vertexId,
            9 + vertexId, 10 + vertexId,
            10 + vertexId, 11 + vertexId,
            11 + vertexId, 8 + vertexId}
        Return index
    End Function
    Public Function WireColors()
        ' One RGB triple per vertex, all black.
        Dim color(3 * 12 - 1) As Single


        For i = 1 To 12
            color(3 * i - 3) = 0.0
            color(3 * i - 2) = 0.0
            color(3 * i - 1) = 0.0
        Next
        Return color
    End Function
    Public Function WireSideIndices(vertexId)
        Dim verticesPerSection As Integer = 12

        ' One longitudinal segment from each of the 12 vertices to its counterpart in the previous
        ' section.
        Dim index() As Integer = {
            vertexId, vertexId - verticesPerSection,
            1 + vertexId, 1 + vertexId - verticesPerSection,
            2 + vertexId, 2 + vertexId - verticesPerSection,
            3 + vertexId, 3 + vertexId - verticesPerSection,
            4 + vertexId, 4 + vertexId - verticesPerSection,
            5 + vertexId, 5 + vertexId - verticesPerSection,
            6 + vertexId, 6 + vertexId - verticesPerSection,
            7 + vertexId, 7 + vertexId - verticesPerSection,
            8 + vertexId, 8 + vertexId - verticesPerSection,
            9 + vertexId, 9 + vertexId - verticesPerSection,
            10 + vertexId, 10 + vertexId - verticesPerSection,
            11 + vertexId, 11 + vertexId - verticesPerSection}
        Return index

    End Function

    ''' <summary>
    ''' per = 0 reproduces Me and per = 1 reproduces sec2; per is not clamped. Example: w1 going
    ''' from 6 to 8 at per = 0.25 gives 6.5. tilt, internalWebs and the material are taken from
    ''' Me only.
    ''' </summary>
    Public Function getIntermediateSectionLinear(sec2 As BoxSection, per As Double)
        Dim sec3 As New BoxSection
        sec3.name = "intermediate"
        sec3.material = Me.material
        sec3.w1 = Me.w1 + (sec2.w1 - Me.w1) * per
        sec3.wo = Me.wo + (sec2.wo - Me.wo) * per
        sec3.H = Me.H + (sec2.H - Me.H) * per
        sec3.tfu = Me.tfu + (sec2.tfu - Me.tfu) * per
        sec3.tfb = Me.tfb + (sec2.tfb - Me.tfb) * per
        sec3.tw = Me.tw + (sec2.tw - Me.tw) * per
        sec3.wb = Me.wb + (sec2.wb - Me.wb) * per
        sec3.hiw = Me.hiw + (sec2.hiw - Me.hiw) * per
        sec3.tilt = Me.tilt
        sec3.internalWebs = Me.internalWebs
        ' hw and Hh are recomputed from the interpolated dimensions instead of being interpolated,
        ' since they depend nonlinearly on them.
        sec3.hw = sec3.tw * Math.Sqrt((sec3.w1 / 2 - sec3.wb - sec3.wo / 2) ^ 2 + (sec3.H - sec3.tfu - sec3.tfb) ^ 2) / (sec3.H - sec3.tfu - sec3.tfb)
        sec3.Hh = sec3.tfb * (sec3.w1 / 2 - sec3.wb - sec3.wo / 2) / (sec3.H - sec3.tfu - sec3.tfb)

        sec3.calcProperties()
        Return sec3
    End Function

    ''' <summary>
    ''' Spline k gives parameter k at Li, in GetSplineValue order (0 is w1 through 7 hiw), so
    ''' splineList needs at least eight splines; tilt, internalWebs and material come from Me.
    ''' </summary>
    Public Function getIntermediateSection(ByRef Li As Double, ByRef splineList As ParabolaSectionData)
        Dim sec3 As New BoxSection
        sec3.name = "intermediate"
        sec3.material = Me.material
        sec3.w1 = splineList.splines(0).SplineValue(Li)
        sec3.wo = splineList.splines(1).SplineValue(Li)
        sec3.H = splineList.splines(2).SplineValue(Li)
        sec3.tfu = splineList.splines(3).SplineValue(Li)
        sec3.tfb = splineList.splines(4).SplineValue(Li)

        sec3.tw = splineList.splines(5).SplineValue(Li)
        sec3.wb = splineList.splines(6).SplineValue(Li)
        sec3.hiw = splineList.splines(7).SplineValue(Li)
        sec3.tilt = Me.tilt
        sec3.internalWebs = Me.internalWebs
        sec3.hw = sec3.tw * Math.Sqrt((sec3.w1 / 2 - sec3.wb - sec3.wo / 2) ^ 2 + (sec3.H - sec3.tfu - sec3.tfb) ^ 2) / (sec3.H - sec3.tfu - sec3.tfb)
        sec3.Hh = sec3.tfb * (sec3.w1 / 2 - sec3.wb - sec3.wo / 2) / (sec3.H - sec3.tfu - sec3.tfb)

        sec3.calcProperties()
        Return sec3
    End Function
    ''' <summary>
    ''' Maps parameter index 0–7 to its dimension in the order getIntermediateSection reads splines;
    ''' any other index returns Nothing.
    ''' </summary>
    Public Function GetSplineValue(i)
        If i = 0 Then Return Me.w1
        If i = 1 Then Return Me.wo
        If i = 2 Then Return Me.H
        If i = 3 Then Return Me.tfu
        If i = 4 Then Return Me.tfb
        If i = 5 Then Return Me.tw
        If i = 6 Then Return Me.wb
        If i = 7 Then Return Me.hiw
    End Function

    ''' <summary>
    ''' Count of indices GetSplineValue answers, 0 through 7.
    ''' </summary>
    Public Function SplineParNum()
        Return 8
    End Function
End Class
