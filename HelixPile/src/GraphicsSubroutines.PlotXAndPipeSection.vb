' Builds vertex, colour and index arrays for two kinds of geometry: a translucent band between a
' reference line and the same line shifted by a scaled value, and a ring-shaped pipe
' cross-section. The band is filled and drawn at once through GraphicsObjectInt. The pipe routine
' gathers its arrays from helper functions into a SectionGraphicsStorage and returns it to the
' caller. Pipe sections list an outer ring of points, then an inner ring, and their indices are
' offset by vertexId.
Imports OpenTK.Graphics.OpenGL
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Policy
Imports System.Drawing.Imaging

Partial Module GraphicsSubroutines

    ''' <summary>
    ''' Draws a band from two rows of points. The first row is lifted in y by scale times V, and the
    ''' second row is the unshifted reference. The rows are stitched into quads.
    ''' </summary>
    Friend Sub RenderPlotX(x, y, z, V, ByVal scale)
        Dim PlotLength As Integer, i
        Dim VertCount As Integer
        Dim tmpGraphics As New GraphicsObjectInt

        PlotLength = x.count

        ' Holds 2*PlotLength vertices at three floats each, and four indices for each of the
        ' PlotLength-1 quads.
        ReDim tmpGraphics.colors(0 To (3 * PlotLength * 2 - 1))
        ReDim tmpGraphics.vertices(0 To (3 * PlotLength * 2 - 1))
        ReDim tmpGraphics.indices(0 To (4 * (PlotLength - 1) - 1))
        ReDim tmpGraphics.Wirevertices(0 To (3 * PlotLength * 2 - 1))
        ReDim tmpGraphics.Wirecolors(0 To (3 * PlotLength * 2 - 1))
        ReDim tmpGraphics.Wireindices(0 To (PlotLength - 1))
        tmpGraphics.renderingStyle = 0

        VertCount = 0

        'x:
        For i = 0 To x.count - 1
            tmpGraphics.vertices(VertCount) = x(i)
            tmpGraphics.vertices(VertCount + 1) = y(i) + scale * V(i)
            tmpGraphics.vertices(VertCount + 2) = z(i)
            VertCount += 3
        Next
        'reference
        For i = 0 To x.count - 1
            ' The reference row begins at vertex number PlotLength, which the quad indices below
            ' rely on.
            tmpGraphics.vertices(VertCount) = x(i)
            tmpGraphics.vertices(VertCount + 1) = y(i)
            tmpGraphics.vertices(VertCount + 2) = z(i)
            VertCount += 3
        Next

        VertCount = 0
        For i = 0 To x.count - 1
            ' Colour bytes are divided by 255 to give the 0 to 1 range.
            tmpGraphics.colors(VertCount) = Color.Aquamarine.R / 255
            tmpGraphics.colors(VertCount + 1) = Color.Aquamarine.G / 255
            tmpGraphics.colors(VertCount + 2) = Color.Aquamarine.B / 255
            VertCount += 3
        Next

        For i = 0 To x.count - 1
            tmpGraphics.colors(VertCount) = Color.Aquamarine.R / 255
            tmpGraphics.colors(VertCount + 1) = Color.Aquamarine.G / 255
            tmpGraphics.colors(VertCount + 2) = Color.Aquamarine.B / 255
            VertCount += 3
        Next

        VertCount = 0
        ' Each quad joins shifted points i and i+1 with their reference partners. With PlotLength
        ' 3 this gives quads 0,1,4,3 and 1,2,5,4.
        For i = 0 To x.count - 2
            tmpGraphics.indices(VertCount) = i
            tmpGraphics.indices(VertCount + 1) = i + 1
            tmpGraphics.indices(VertCount + 2) = PlotLength + i + 1
            tmpGraphics.indices(VertCount + 3) = PlotLength + i
            VertCount += 4
        Next

        Call tmpGraphics.drawGraphicsOpacity(0.5)

    End Sub

    Public Function DrawSection3DPipe(D, D0, ByVal color, ByVal xc, yc, zc, vertexId, connectWithPrevious, thetax, thetay, thetaz, wireOffset, Nv)
        Dim tmpGraphics As New SectionGraphicsStorage

        tmpGraphics.Sectionvertices = SectionVerticesPipe(D, D0, xc, yc, zc, thetax, thetay, thetaz, Nv)
        tmpGraphics.Wirevertices = SectionWireVerticesPipe(D, D0, xc, yc, zc, thetax, thetay, thetaz, wireOffset, Nv)
        tmpGraphics.Sectionindices = SectionIndicesPipe(vertexId, Nv)
        tmpGraphics.Sectioncolors = SectionColorsPipe(color, Nv)
        tmpGraphics.Wireindices = WireIndicesPipe(vertexId, Nv)
        tmpGraphics.Wirecolors = WireColorsPipe(Nv)

        ' Side faces that join this section to the one before are built only on request, so those
        ' fields stay unset otherwise.
        If connectWithPrevious Then
            tmpGraphics.SideIndices = SideIndicesPipe(vertexId, Nv)
            tmpGraphics.WireSideIndices = WireSideIndicesPipe(vertexId, Nv)
        End If

        tmpGraphics.renderingstyle = 0

        Return tmpGraphics
    End Function
    Public Function SectionVerticesPipe(D, D0, ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz, ByVal Nv)
        Dim tmpVertices(0 To (Nv * 3 * 2 - 1)) As Single
        Dim i As Integer, ii As Integer

        For i = 1 To Nv
            ' The angle runs from 2π/Nv to 2π, so the last point sits at angle zero. The outer
            ' ring uses diameter D.
            tmpVertices(3 * (i - 1)) = xc + D / 2 * Math.Cos(i / Nv * 2 * Math.PI)
            tmpVertices(3 * (i - 1) + 1) = yc + D / 2 * Math.Sin(i / Nv * 2 * Math.PI)
            tmpVertices(3 * (i - 1) + 2) = zc
        Next
        For ii = 1 To Nv
            ' The inner ring of diameter D0 starts at vertex Nv, after all of the outer ring.
            tmpVertices(3 * (ii - 1) + 3 * Nv) = xc + D0 / 2 * Math.Cos(ii / Nv * 2 * Math.PI)
            tmpVertices(3 * (ii - 1) + 3 * Nv + 1) = yc + D0 / 2 * Math.Sin(ii / Nv * 2 * Math.PI)
            tmpVertices(3 * (ii - 1) + 3 * Nv + 2) = zc
        Next

        ' This is 2*Nv points. Each point is handed to rotatePoint with the section centre and the
        ' three angles.
        Dim tmpCount As Double = tmpVertices.Count / 3
        Dim tmpb As Double = 1
        Do While (tmpb <= tmpCount)
            Call rotatePoint(tmpVertices(3 * (tmpb - 1)), tmpVertices(3 * (tmpb - 1) + 1), tmpVertices(3 * (tmpb - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
            tmpb += 1
        Loop

        Return tmpVertices
    End Function

    Public Function SectionIndicesPipe(ByVal vertexId, ByVal Nv) As Object
        Dim tmpIndices(0 To (Nv * 4 - 1)) As Integer
        Dim i
        Dim ia As Integer

        ' Quad i joins outer points i and i+1 to inner points i+1 and i, all shifted by vertexId.
        For i = 0 To Nv - 2
            tmpIndices(4 * i) = vertexId + i
            tmpIndices(4 * i + 1) = vertexId + i + 1
            tmpIndices(4 * i + 2) = vertexId + Nv + i + 1
            tmpIndices(4 * i + 3) = vertexId + Nv + i
        Next

        ' The last quad wraps back to the first points. With Nv 4 and vertexId 0 it is 3,0,4,7.
        ia = Nv - 1
        tmpIndices(4 * ia) = vertexId + ia
        tmpIndices(4 * ia + 1) = vertexId
        tmpIndices(4 * ia + 2) = vertexId + Nv
        tmpIndices(4 * ia + 3) = vertexId + Nv + ia

        Return tmpIndices
    End Function


End Module
