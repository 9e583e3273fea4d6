''' <summary>
''' Builds render buffers for a circular section: 32 rim points at angles i/32·2π around the centre,
''' plus the centre itself at index 32 (99 floats), all rotated about that centre. The face is a fan
''' of 32 triangles, and its colours brighten along a sine ramp. getStorageSection bundles these
''' into a SectionGraphicsStorage. When connectWithPrevious is set, it adds 64 side triangles that
''' join each rim point to the vertex 33 positions earlier, so the previous section must sit
''' directly before this one. The black wire outline uses diameter Dcirc·ConvDX + offset/2.
''' rotatePoint rotates about z, then x, then y.
''' </summary>
Public Class GraphicsCircSection
    Dim Dcirc As Double
    Public numVertex, numIndices, numSideNdices, numWireIndices, numWireSideIndices As Integer

    Public Sub New(ByRef Dcirc As Double)
        Me.numVertex = 99
        Me.numIndices = 96
        Me.numSideNdices = 96 * 2
        Me.numWireIndices = 64
        Me.numWireSideIndices = 0
        Me.Dcirc = Dcirc
    End Sub
    Public Function getStorageSection(ByRef xc As Double, ByRef yc As Double, ByRef zc As Double, ByRef vertexid As Integer, ByRef connectWithPrevious As Boolean, ByRef thetax As Double, ByRef thetay As Double, ByRef thetaz As Double, ByRef wireOffset As Double, ByRef color As Color)
        Dim storage As New SectionGraphicsStorage()
        storage.Sectionvertices = Me.SectionVertices(xc, yc, zc, thetax, thetay, thetaz)
        storage.Wirevertices = Me.SectionWireVertices(xc, yc, zc, thetax, thetay, thetaz, wireOffset)
        storage.Sectionindices = Me.SectionIndices(vertexid)
        storage.Sectioncolors = Me.SectionColors(color)
        storage.Wireindices = Me.WireIndices(vertexid)
        storage.Wirecolors = Me.WireColors()
        If connectWithPrevious Then
            storage.SideIndices = Me.SideIndices(vertexid)
            storage.WireSideIndices = {}
        End If
        storage.renderingstyle = 1
        Return storage
    End Function
    Public Function SectionVertices(ByRef xc As Double, ByRef yc As Double, ByRef zc As Double, ByRef thetax As Double, ByRef thetay As Double, ByRef thetaz As Double)
        Dim vertices(numVertex - 1) As Single
        Dim Di As Double = Me.Dcirc
        For i = 1 To 32
            vertices(3 * (i - 1)) = xc + Di / 2 * Math.Cos(i / 32 * 2 * Math.PI)
            vertices(3 * (i - 1) + 1) = yc + Di / 2 * Math.Sin(i / 32 * 2 * Math.PI)
            vertices(3 * (i - 1) + 2) = zc
        Next
        ' center point of the section
        vertices(96) = xc
        vertices(97) = yc
        vertices(98) = zc

        Dim numPoints = vertices.Count() / 3
        Dim registro = 1
        Do While registro <= numPoints
            rotatePoint(vertices(3 * (registro - 1)), vertices(3 * (registro - 1) + 1), vertices(3 * (registro - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
            registro = registro + 1
        Loop
        Return vertices
    End Function
    Public Function SectionIndices(ByRef vertexId As Integer)
        Dim indices(numIndices - 1) As Integer
        For i = 1 To 31
            indices(3 * (i - 1)) = vertexId + 32
            indices(3 * (i - 1) + 1) = vertexId + i - 1
            indices(3 * (i - 1) + 2) = vertexId + i
        Next
        ' last triangle closing the section
        indices(93) = vertexId + 32
        indices(94) = vertexId + 31
        indices(95) = vertexId + 0
        Return indices
    End Function
    Public Function SectionColors(ByRef color As Color)
        Dim colores(numVertex - 1) As Single
        For i = 1 To 33
            colores(3 * i - 3) = color.R / 255 + Math.Sin((i) * Math.PI / (33)) * 0.23
            colores(3 * i - 2) = color.G / 255 + Math.Sin((i) * Math.PI / (33)) * 0.23
            colores(3 * i - 1) = color.B / 255 + Math.Sin((i) * Math.PI / (33)) * 0.23
        Next
        Return colores
    End Function
    Public Function SideIndices(ByRef vertexId As Integer)
        Dim indices(numIndices * 2 - 1) As Integer
        Dim offset As Integer = 33
        For i = 1 To 31
            'counterclockwise triangle
            indices(6 * (i - 1)) = vertexId + (i - 1)
            indices(6 * (i - 1) + 1) = vertexId + (i)
            indices(6 * (i - 1) + 2) = vertexId + (i - 1 - offset)
            'clockwise triangle
            indices(6 * (i - 1) + 3) = vertexId + (i - 1 - offset)
            indices(6 * (i - 1) + 4) = vertexId + (i - offset)
            indices(6 * (i - 1) + 5) = vertexId + (i)
        Next
        ' last triangles
        ' counterclockwise triangle
        indices(186) = vertexId + 0
        indices(187) = vertexId + 31
        indices(188) = vertexId + 0 - offset
        'clockwise triangle
        indices(189) = vertexId + 0 - offset
        indices(190) = vertexId + 31 - offset
        indices(191) = vertexId + 31
        Return indices
    End Function
    Public Function SectionWireVertices(ByRef xc As Double, ByRef yc As Double, ByRef zc As Double, ByRef thetax As Double, ByRef thetay As Double, ByRef thetaz As Double, ByRef offset As Double)
        Dim vertices(numVertex - 1) As Single
        Dim Di As Double = Me.Dcirc * MOD_3D_Project.GeneralInfo().ConvDX + offset / 2
        For i = 1 To 32
            vertices(3 * (i - 1)) = xc + Di / 2 * Math.Cos(i / 32 * 2 * Math.PI)
            vertices(3 * (i - 1) + 1) = yc + Di / 2 * Math.Sin(i / 32 * 2 * Math.PI)
            vertices(3 * (i - 1) + 2) = zc
        Next
        ' center point of the section
        vertices(96) = xc
        vertices(97) = yc
        vertices(98) = zc

        Dim numPoints = vertices.Count() / 3
        Dim registro = 1
        Do While registro <= numPoints
            rotatePoint(vertices(3 * (registro - 1)), vertices(3 * (registro - 1) + 1), vertices(3 * (registro - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
            registro = registro + 1
        Loop
        Return vertices
    End Function
    Public Function WireIndices(ByRef vertexId As Integer)
        Dim indices(numWireIndices - 1) As Integer
        For i = 1 To 31
            indices(2 * (i - 1)) = vertexId + (i - 1)
            indices(2 * (i - 1) + 1) = vertexId + i
        Next
        ' last segment closing the outline
        indices(62) = vertexId + 0
        indices(63) = vertexId + 31
        Return indices
    End Function
    Public Function WireColors()
        Dim colores(numVertex - 1) As Single
        For i = 1 To 33
            colores(3 * i - 3) = 0
            colores(3 * i - 2) = 0
            colores(3 * i - 1) = 0
        Next
        Return colores
    End Function
    Public Function WireSideIndices(ByRef vertexId As Integer)
        Dim indices(numWireIndices - 1) As Integer
        For i = 1 To 31
            indices(2 * (i - 1)) = vertexId + (i - 1)
            indices(2 * (i - 1) + 1) = vertexId + i
        Next
        ' last segment closing the outline
        indices(62) = vertexId + 0
        indices(63) = vertexId + 31
        Return indices
    End Function
    Public Sub rotatePoint(ByRef x As Double, ByRef y As Double, ByRef z As Double, ByVal xc As Double, ByVal yc As Double, ByVal zc As Double, ByRef thetax As Double, ByRef thetay As Double, ByRef thetaz As Double)
        Dim newX, newy, newZ As Single
        x = x - xc
        y = y - yc
        z = z - zc
        'rotacion alrededor de z
        If thetaz <> 0 Then
            newX = x * Math.Cos(thetaz) - y * Math.Sin(thetaz)
            newy = x * Math.Sin(thetaz) + y * Math.Cos(thetaz)
            x = newX
            y = newy
        End If
        'rx(thetax)
        If thetax <> 0 Then
            newy = y * Math.Cos(thetax) - z * Math.Sin(thetax)
            newZ = y * Math.Sin(thetax) + z * Math.Cos(thetax)
            y = newy
            z = newZ
        End If
        'ry(thetay)
        If thetay <> 0 Then
            newZ = z * Math.Cos(thetay) - x * Math.Sin(thetay)
            newX = z * Math.Sin(thetay) + x * Math.Cos(thetay)
            z = newZ
            x = newX
        End If
        x = x + xc
        y = y + yc
        z = z + zc
    End Sub
End Class
