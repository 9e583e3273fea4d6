''' <summary>
''' Describes a solid rectangular slab of width W and depth tf. calcProperties computes the section
''' values from a polygon and from the material, so it must run again after W, tf or material
''' change. Draw2DSection draws the rectangle in a picture box. DrawSection packs one outline of
''' four vertices into a SectionGraphicsStorageLORNETIA: vertex coordinates, a face quad, wire
''' lines, colours, and, when connecting, quads and lines to the previous section. The previous
''' section is assumed to occupy the four vertex ids just before vertexId.
''' </summary>
Public Class slabSection
    Dim sectionGraphics As New graphics2dLORNETIA
    Public type As String = "slabSection"
    Public W As Double          ' width of external girder
    Public tf As Double
    Public Rvoid As Double
    Public Nvoid As Double
    Public material As Elastic ' material
    Public name As String
    Public A As Double
    Public Iy As Double
    Public Iz As Double
    Public E As Double
    Public G As Double
    Public J As Double
    Public mass As Double


    ' geometirc propoerties
    Public numVertex As Integer = 36
    Public numIndices As Integer = 16
    Public numSideNdices As Integer = 48
    Public numWireIndices As Integer = 24
    Public numWireSideIndices As Integer = 24

    Public Sub New(name, material,
                   w1, wo, H, tfu, tfb, hw, wb, tilt,
                   Optional internalwebs = 0, Optional hiw = 0)
        Me.name = name
        Me.material = material

        calcProperties()
    End Sub
    Public Sub New()
        name = "Default Section"
        material = New Elastic(29000000, 11400000, 2.5)
        calcProperties()
    End Sub
    Public Sub New(name)
        Me.name = name
        material = New Elastic(29000000, 11400000, 2.5)
        calcProperties()
    End Sub
    Public Function CopyMe()
        Dim result
        Return result
    End Function

    Public Sub load(words() As Object)
        calcProperties()
    End Sub
    Public Sub save()
        PrintLine(1, name)
    End Sub
    ''' <summary>
    ''' The polygon runs from the top-left corner clockwise and closes back on the start, with the
    ''' top at 0 and the bottom at -tf. For W=2 and tf=0.5 the corners are (-1,0), (1,0), (1,-0.5)
    ''' and (-1,-0.5). mass is A times material.rho.
    ''' </summary>
    Public Sub calcProperties()


        Dim slaLornetia As New PolygonalSection
        Dim lstpol As New polygon(1)
        lstpol.addPoint(New point2d(-W / 2, 0))
        lstpol.addPoint(New point2d(W / 2, 0))
        lstpol.addPoint(New point2d(W / 2, -tf))
        lstpol.addPoint(New point2d(-W / 2, -tf))
        lstpol.addPoint(New point2d(-W / 2, 0))
        slaLornetia.addPolygon(lstpol)
        A = slaLornetia.calcA()
        Iy = slaLornetia.calIx()
        Iz = slaLornetia.calIz()
        J = slaLornetia.calJ()
        ' E and G are copied from material at this point, so later edits to material take effect
        ' only after calcProperties runs again.
        E = material.E
        G = material.G
        mass = A * material.rho
    End Sub
    Public Sub Draw2DSection(ByRef illustration As PictureBox, ByRef graphics As Graphics)

        sectionGraphics.define(illustration, illustration.BackColor)
        sectionGraphics.clearBackGround()

        Dim secline As New Pen(Brushes.Black, 0.1)
        Dim centerline As New Pen(Brushes.DimGray, 1)
        ' The smaller of the two fit ratios is used so the whole slab fits, with a 10% margin. For
        ' a 200x100 surface, W=10 and tf=0.5, the ratios are 20 and 200, so scale = 0.9*20 = 18.
        Dim scale As Single = 0.9 * Math.Min(sectionGraphics.width / W, sectionGraphics.height / tf)
        ' panel
        Dim pan(3) As pointLornetia
        pan(0) = New pointLornetia(-W / 2, tf / 2, 0)
        pan(1) = New pointLornetia(W / 2, tf / 2, 0)
        pan(2) = New pointLornetia(W / 2, -tf / 2, 0)
        pan(3) = New pointLornetia(-W / 2, -tf / 2, 0)
        sectionGraphics.drawFillPolygon(secline, Brushes.LightGray, pan, scale, 0, 0)
        sectionGraphics.RenderInPicture(graphics)
        secline.Dispose()
        centerline.Dispose()
    End Sub

    ''' <summary>
    ''' vertexId is the index of this section's first vertex in the shared vertex buffer. Side data
    ''' is built only when connecting, because it refers to the previous section's vertex ids
    ''' vertexId-4 to vertexId-1.
    ''' </summary>
    Public Function DrawSection(xc, yc, zc, vertexId, connectWithPrevious, thetax, thetay, thetaz)
        Dim sect As New SectionGraphicsStorageLORNETIA
        sect.Sectionvertices = SectionVertices(xc, yc, zc, thetax, thetay, thetaz)
        sect.Sectionindices = SectionIndices(vertexId)
        sect.Sectioncolors = SectionColors()
        sect.Wireindices = WireIndices(vertexId)
        sect.Wirecolors = WireColors()
        If connectWithPrevious Then
            sect.SideIndices = SideIndices(vertexId)
            sect.WireSideIndices = WireSideIndices(vertexId)
        End If
        Return sect
    End Function
    ''' <summary>
    ''' Twelve floats for four corners, three each. All corners lie at y = yc, with z running from
    ''' zc down to zc - tf. Each corner is then rotated about (xc, yc, zc), and nPoints = 12/3 = 4.
    ''' </summary>
    Public Function SectionVertices(xc, yc, zc, Optional thetax = 0, Optional thetay = 0, Optional thetaz = 0)
        Dim vertices(11) As Single
        vertices(0) = xc - W / 2
        vertices(1) = yc
        vertices(2) = zc
        vertices(3) = xc + W / 2
        vertices(4) = yc
        vertices(5) = zc
        vertices(6) = xc + W / 2
        vertices(7) = yc
        vertices(8) = zc - tf

        vertices(9) = xc - W / 2
        vertices(10) = yc
        vertices(11) = zc - tf
        'rotate
        Dim nPoints As Double = vertices.Count / 3
        For i = 1 To nPoints
            Geometry.rotatePointLORNETIA(vertices(3 * (i - 1)), vertices(3 * (i - 1) + 1), vertices(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
        Next
        Return vertices
    End Function
    ''' <summary>
    ''' The ids are stored as Int16, so vertexId+3 must stay within the Int16 range.
    ''' </summary>
    Public Function SectionIndices(ByVal vertexId)
        Dim indices(3) As Int16
        indices(0) = vertexId + 0
        indices(1) = vertexId + 1
        indices(2) = vertexId + 2
        indices(3) = vertexId + 3
        Return indices
    End Function
    ''' <summary>
    ''' The grey level falls slightly from each vertex to the next: i=1 gives 0.85 and i=4 gives
    ''' 0.7.
    ''' </summary>
    Public Function SectionColors()
        Dim colors(11) As Single
        For i = 1 To 4
            colors(3 * i - 3) = 0.9 - i / 12 * 0.6
            colors(3 * i - 2) = 0.9 - i / 12 * 0.6
            colors(3 * i - 1) = 0.9 - i / 12 * 0.6
        Next
        Return colors
    End Function
    ''' <summary>
    ''' Four quads, each joining edge k to k+1 of this outline with the same edge of the previous
    ''' outline, n=4 ids earlier; the last quad wraps vertex 3 back to vertex 0. For vertexId=8 the
    ''' first quad is 8, 9, 5, 4.
    ''' </summary>
    Public Function SideIndices(ByVal vertexId)
        Dim n As Int32 = 4
        Dim indices(15) As Int16
        indices(0) = vertexId 'prev
        indices(1) = vertexId + 1
        indices(2) = vertexId + 1 - n ', type
        indices(3) = vertexId - n '  prev ex sect

        indices(4) = vertexId + 1
        indices(5) = vertexId + 2
        indices(6) = vertexId + 2 - n ', type
        indices(7) = vertexId + 1 - n '  prev ex sect

        indices(8) = vertexId + 2
        indices(9) = vertexId + 3
        indices(10) = vertexId + 3 - n ', type
        indices(11) = vertexId + 2 - n '  prev ex sect

        indices(12) = vertexId + 3
        indices(13) = vertexId 'prev
        indices(14) = vertexId - n ' type
        indices(15) = vertexId + 3 - n '  prev ex sec

        Return indices

    End Function
    ''' <summary>
    ''' Four line pairs trace the outline, and the last pair closes it from vertex 3 back to vertex
    ''' 0.
    ''' </summary>
    Public Function WireIndices(ByVal vertexId)
        Dim indices(7) As Int16
        indices(0) = vertexId + 0
        indices(1) = vertexId + 1
        indices(2) = vertexId + 1
        indices(3) = vertexId + 2
        indices(4) = vertexId + 2
        indices(5) = vertexId + 3
        indices(6) = vertexId + 3
        indices(7) = vertexId + 0
        Return indices
    End Function
    Public Function WireColors()
        Dim colors(11) As Single
        For i = 1 To 4
            colors(3 * i - 3) = 0
            colors(3 * i - 2) = 0
            colors(3 * i - 1) = 0
        Next
        Return colors
    End Function
    ''' <summary>
    ''' Four line segments, each joining a vertex to its counterpart in the previous section; for
    ''' vertexId=8 they are 8-4, 9-5, 10-6 and 11-7.
    ''' </summary>
    Public Function WireSideIndices(ByVal vertexId)
        Dim n As Int32 = 4
        Dim indices(7) As Int16
        indices(0) = vertexId
        indices(1) = vertexId - n
        indices(2) = vertexId + 1
        indices(3) = vertexId + 1 - n
        indices(4) = vertexId + 2
        indices(5) = vertexId + 2 - n
        indices(6) = vertexId + 3
        indices(7) = vertexId + 3 - n
        Return indices

    End Function
    Public Function getIntermediateSectionLinear(ByVal sec2 As slabSection, per As Double)
        Dim sec As New slabSection
        sec.name = "intermediate"
        Return sec
    End Function
    Public Function getIntermediateSection(ByRef Li As Double, ByRef splineList As ParabolaSectionData)
        Dim sec As New BoxSection
        sec.name = "intermediate"
    End Function
    Public Function GetSplineValue(i)
        Dim value
        Return value
    End Function

    ''' <summary>
    ''' ParabolaSectionData.AddSection uses this count to create and fill one sample list per
    ''' parameter.
    ''' </summary>
    Public Function SplineParNum()
        Return 8
    End Function
End Class
