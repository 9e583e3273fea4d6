' Describes a deck girder cross section as a list of polygonal sections and uses it two ways. The
' first polygonal alone gives the area, centroid, E, G and the 2D drawing, while Ix, Iz, J, mass
' and the top and bottom extents combine every polygonal. For 3D output, template vertex and index
' arrays are filled outside this class. DrawSection then places a copy at a given point and
' rotation and offsets its indices by vertexId, so many sections can share one buffer.
' calculateNums3Dgraphics reads the lengths of the template arrays, so it only works once all five
' are assigned.
Imports System.Net.Security
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports HelixPile.Geometry
Imports Clipper2Lib

Public Class deckGirder
    Public x, y As Double
    Public polygonals As New List(Of PolygonalSection)
    'Graphics
    Public numVertex As Integer
    Public numIndices, numSideNdices As Integer
    Public numWireIndices, numWireSideIndices As Integer
    Public verticesBasic() As Single
    Public indices() As Integer, colors() As Single
    Public sideindices() As Integer
    Public Wireindices() As Integer
    Public wirecolors() As Single
    Public wireSideIndices() As Integer


    ''' <summary>
    ''' The first polygonal is centred on the girder's (x, y) using the midpoint of its bounding
    ''' box. For example, with xmin 0, xmax 2 and x = 10, minbaricx is 1, so a vertex at 0 lands at
    ''' 9.
    ''' </summary>
    Public Sub Draw2DSection(ByRef sectionGraphics As graphics2dLORNETIA, ByRef illustration As PictureBox, ByRef graphics As Drawing.Graphics, ByRef scale As Double)
        Dim gridPen As New Pen(Brushes.Black, 0.1), drawPen As New Pen(Brushes.DimGray, 1)
        Dim holeBrush As New SolidBrush(illustration.BackColor)
        Dim minbaricx, minbaricy As Double
        minbaricx = (polygonals(0).getXmax + polygonals(0).getXmin) / 2
        minbaricy = (polygonals(0).getYmax + polygonals(0).getYmin) / 2
        Dim pts() As pointLornetia
        ' Solid outlines (InOut = 1) are filled light gray first.
        For pic As Integer = 0 To polygonals(0).polygons.Count - 1
            If polygonals(0).polygons(pic).InOut = 1 Then
                ReDim pts(polygonals(0).polygons(pic).points2d.Count - 1)
                For p As Integer = 0 To polygonals(0).polygons(pic).points2d.Count - 1
                    pts(p) = New pointLornetia(x - minbaricx + polygonals(0).polygons(pic).points2d(p).x, y - minbaricy + polygonals(0).polygons(pic).points2d(p).y, 0, 0)
                Next
                sectionGraphics.drawFillPolygon(gridPen, Brushes.LightGray, pts, scale, 0, 0)
            End If
        Next

        ' Holes (InOut = -1) are painted afterwards in the picture's background colour, so they
        ' cover the solid fill; reversing the two loops would hide the holes.
        For pic As Integer = 0 To polygonals(0).polygons.Count - 1
            If polygonals(0).polygons(pic).InOut = -1 Then
                ReDim pts(polygonals(0).polygons(pic).points2d.Count - 1)
                For p As Integer = 0 To polygonals(0).polygons(pic).points2d.Count - 1
                    pts(p) = New pointLornetia(x - minbaricx + polygonals(0).polygons(pic).points2d(p).x, y - minbaricy + polygonals(0).polygons(pic).points2d(p).y, 0, 0)
                Next
                sectionGraphics.drawFillPolygon(gridPen, holeBrush, pts, scale, 0, 0)
            End If
        Next
        holeBrush.Dispose()
        gridPen.Dispose()
        drawPen.Dispose()
    End Sub

    ''' <summary>
    ''' The returned storage takes the colors and wirecolors arrays by reference rather than copying
    ''' them. Side strips are built only when connectWithPrevious is set, because they join this
    ''' section to the one placed before it.
    ''' </summary>
    Public Function DrawSection(xc, yc, zc, vertexId, connectWithPrevious, thetax, thetay, thetaz)
        Dim result As New SectionGraphicsStorage

        result.Sectionvertices = SectionVertices(xc, yc, zc, thetax, thetay, thetaz)
        result.Sectionindices = SectionIndices(vertexId)
        result.Sectioncolors = colors

        result.Wireindices = SectionWireIndices(vertexId)
        result.Wirecolors = wirecolors
        If connectWithPrevious Then
            result.SideIndices = SectionSideIndices(vertexId)
            result.WireSideIndices = sectionWireSideIndices(vertexId)
        End If
        DrawSection = result
    End Function
    ''' <summary>
    ''' verticesBasic is a flat x,y,z list, so its length must be a multiple of 3. For example, 6
    ''' values give pointi 1 and 2, which cover elements 0–2 and 3–5.
    ''' </summary>
    Public Function SectionVertices(xc, yc, zc, Optional thetax = 0, Optional thetay = 0, Optional thetaz = 0)
        Dim rotated(verticesBasic.GetUpperBound(0)) As Single

        For pointi As Double = 1 To rotated.Count / 3
            rotated(3 * (pointi - 1)) = verticesBasic(3 * (pointi - 1)) + xc
            rotated(3 * (pointi - 1) + 1) = verticesBasic(3 * (pointi - 1) + 1) + yc
            rotated(3 * (pointi - 1) + 2) = verticesBasic(3 * (pointi - 1) + 2) + zc
        Next

        ' Translation is finished for every point before any rotation, and each point is rotated
        ' about the placement point (xc, yc, zc) itself.
        For pointi As Double = 1 To rotated.Count / 3
            rotatePointLORNETIA(rotated(3 * (pointi - 1)), rotated(3 * (pointi - 1) + 1), rotated(3 * (pointi - 1) + 2),
                          xc, yc, zc, thetax, thetay, thetaz)
        Next

        SectionVertices = rotated
    End Function

    ''' <summary>
    ''' Each template index is shifted by vertexId so it addresses this section's block in a shared
    ''' vertex buffer. For example, {0,1,2} with vertexId 40 becomes {40,41,42}.
    ''' </summary>
    Public Function SectionIndices(vertexId)
        Dim indi(indices.GetUpperBound(0)) As Integer
        For dd As Integer = 0 To indices.GetUpperBound(0)
            indi(dd) = indices(dd) + vertexId
        Next
        SectionIndices = indi
    End Function

    Public Function SectionSideIndices(vertexId)
        Dim indi(sideindices.GetUpperBound(0)) As Integer
        For dd As Integer = 0 To sideindices.GetUpperBound(0)
            indi(dd) = sideindices(dd) + vertexId
        Next
        SectionSideIndices = indi
    End Function
    Public Function SectionWireIndices(vertexId)
        Dim wireIndicesShifted(Wireindices.GetUpperBound(0)) As Integer
        For dd As Integer = 0 To Wireindices.GetUpperBound(0)
            wireIndicesShifted(dd) = Wireindices(dd) + vertexId
        Next
        SectionWireIndices = wireIndicesShifted
    End Function

    Public Function sectionWireSideIndices(vertexId)
        Dim indi(wireSideIndices.GetUpperBound(0)) As Integer
        For dd As Integer = 0 To wireSideIndices.GetUpperBound(0)
            indi(dd) = wireSideIndices(dd) + vertexId
        Next
        sectionWireSideIndices = indi
    End Function
    ''' <summary>
    ''' These are element counts of the arrays, so numVertex counts Singles, which is three per
    ''' point.
    ''' </summary>
    Public Sub calculateNums3Dgraphics()
        numVertex = verticesBasic.GetUpperBound(0) + 1
        numIndices = indices.GetUpperBound(0) + 1
        numSideNdices = sideindices.GetUpperBound(0) + 1
        numWireIndices = Wireindices.GetUpperBound(0) + 1
        numWireSideIndices = wireSideIndices.GetUpperBound(0) + 1
    End Sub

    ''' <summary>
    ''' The area comes only from the first polygonal, unlike the inertia sums below.
    ''' </summary>
    Public Function getA()
        getA = polygonals(0).calcA
    End Function
    Public Function getIx()
        Dim temp As Double
        For x As Integer = 0 To polygonals.Count - 1
            temp = temp + polygonals(x).calIx
        Next
        getIx = temp
    End Function
    Public Function getIz()
        Dim temp As Double
        For x As Integer = 0 To polygonals.Count - 1
            temp = temp + polygonals(x).calIz
        Next
        getIz = temp
    End Function
    Public Function getJ()
        Dim temp As Double
        For x As Integer = 0 To polygonals.Count - 1
            temp = temp + polygonals(x).calJ
        Next
        Return temp
    End Function
    Public Function getCtr() As point2d
        getCtr = polygonals(0).calCtr
    End Function
    ''' <summary>
    ''' temp starts at 0, so the result is never below 0. For example, tops of 5 and 3 give 5, while
    ''' tops that are all -2 give 0.
    ''' </summary>
    Public Function topY()
        Dim temp As Double
        For x As Integer = 0 To polygonals.Count - 1
            temp = Math.Max(temp, +polygonals(x).getTopY)
        Next
        Return temp
    End Function
    ''' <summary>
    ''' Starting from 0, the result is never above 0.
    ''' </summary>
    Public Function bottomY()
        Dim temp As Double
        For x As Integer = 0 To polygonals.Count - 1
            temp = Math.Min(temp, +polygonals(x).getBottomY)
        Next
        Return temp
    End Function
    Public Function getE()
        getE = polygonals(0).Material.E
    End Function
    Public Function getG()
        getG = polygonals(0).Material.G
    End Function
    ''' <summary>
    ''' Sums rho × area over every polygonal, so each can carry its own material.
    ''' </summary>
    Public Function getmass()
        Dim density As Double
        For x As Integer = 0 To polygonals.Count - 1
            density += polygonals(x).Material.rho * polygonals(x).calcA
        Next
        Return density
    End Function


End Class
''' <summary>
''' Declares no members.
''' </summary>
Public Class deckSlab
End Class
