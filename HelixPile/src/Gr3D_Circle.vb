Partial Public Class Gr3D_Circle
    Inherits Graphics3DbeamSection

    ' defining beamsection properties
    Private D As Double
    Private Ngon As Integer = 16 ' number of sections segmentation

    Private angle As Double

    ''' <summary>
    ''' D is the full width, and the rings use radius D/2.
    ''' </summary>
    Sub New(ByRef D As Double, ByRef angle As Double, ByRef colorS As System.Drawing.Color)
        Me.D = D
        Me.angle = angle
        Me.colorS = colorS
    End Sub

    Overrides Function createGraphics(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double) As Object
        ' Both ends use the section colour, with wire offset 0.
        Return FunDraw(colorS, colorS, x1, y1, z1, x2, y2, z2, 0)
    End Function
    Overrides Function createGraphicsColor(ByRef color1 As System.Drawing.Color, ByRef color2 As System.Drawing.Color, ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double) As Object
        Return FunDraw(color1, color2, x1, y1, z1, x2, y2, z2, 0)
    End Function

    Function FunDraw(ByRef color1 As Color, ByRef color2 As Color, ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double, ByRef wireoffset As Double)
        '*****creating the three dimensional graphics object as an link 1 element acting as an truss
        Dim graphics As New GraphicsObjectInt
        graphics.renderingStyle = RenderingStyle.facets

        ' defining the graphics object components
        Dim sectionPoints As Integer = 2 ' if the beam element (truss can connect more than 2 nodes)
        ' 16 + 1 + 16 = 33 vertices per section (two rings and a centre), times 3 gives 99 floats.
        Dim verticesBeamSection As Integer = (Ngon + 1 + Ngon) * 3 ' number of vertices for each Beamsection
        Dim indicesBeamSection As Integer = (Ngon) * 3
        Dim indicesConnection As Integer = Ngon * 2 * 3    ' number of the indices for connecting two sections
        Dim wireindicesBeamSection As Integer = Ngon * 2
        Dim wireindicesConnection As Integer = 0


        ' The arrays hold exactly two sections. The running offsets must end at their upper
        ' bounds.
        ReDim graphics.vertices(sectionPoints * verticesBeamSection - 1)  ' Vertices
        ReDim graphics.Wirevertices(sectionPoints * verticesBeamSection - 1) 'wire vertices for the black line
        ReDim graphics.colors(sectionPoints * verticesBeamSection - 1)    ' colors sec
        ReDim graphics.normals(sectionPoints * verticesBeamSection - 1)   ' normals sec
        ' Two caps of 48 and one side wall of 96 give 192 entries, exactly what the two
        ' calcSection3D calls write.
        ReDim graphics.indices(sectionPoints * indicesBeamSection + (sectionPoints - 1) * indicesConnection - 1)   ' indices of vertices
        ReDim graphics.Wirecolors(sectionPoints * verticesBeamSection - 1)
        ' Each section writes 2*Ngon = 32 outline entries, 64 in all. No lines run along the
        ' member.
        ReDim graphics.Wireindices(sectionPoints * wireindicesBeamSection + (sectionPoints - 1) * wireindicesConnection - 1) ' indices of wire-vertices

        Dim vertexId As Integer = 0
        Dim indexId As Integer = 0
        Dim wireIndexId As Integer = 0

        '  defining local coordinate system
        Dim thetax As Double, thetay As Double, thetaz As Double
        ' ylocal is filled element by element, so it must already hold three elements.
        Dim xlocal(2), ylocal(2), zlocal(2) As Double
        Call calcLocalCoordinates(xlocal, ylocal, zlocal, x1, y1, z1, x2, y2, z2)


        ' create graphic 1. section
        Call calcSection3D(graphics, x1, y1, z1, False, xlocal, ylocal, zlocal, thetax, thetaz, thetay, wireoffset, color1, vertexId, indexId, wireIndexId, New Single() {x1 - x2, y1 - y2, z1 - z2})

        ' create graphic 2. section
        Call calcSection3D(graphics, x2, y2, z2, True, xlocal, ylocal, zlocal, thetax, thetaz, thetay, wireoffset, color2, vertexId, indexId, wireIndexId, New Single() {x2 - x1, y2 - y1, z2 - z1})

        Return graphics
    End Function

    '****** inputs initial coordinates x1,y1,z1 and x2,y2,z2 , section components vectors xc,yc,yc and create the section at node i.
    Sub calcLocalCoordinates(ByRef xlocal() As Double, ByRef ylocal() As Double, ByRef zlocal() As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double)
        ' a ) calculation of zlocal vector
        Dim length As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2 + (z2 - z1) ^ 2) ' length of the element
        ' Assigning a new array reaches the caller only because zlocal is ByRef. A member with
        ' both ends equal gives length 0 and NaN components.
        zlocal = {(x2 - x1) / length, (y2 - y1) / length, (z2 - z1) / length}


        ' b) calculation of ylocal vector = (global(arb)-zlocal*dotproduct(zlocal(dot)global(arb)))
        '(xlocal vector is not needed in this routine)
        ' global(arb) : for x local::(0,1,0) for elements parallel to GCS z axis::(0,0,1) or (0,0,-1)  
        ' for y local::(1,0,0) and for  elements parallel to GCS z axis (-1,0,0)
        Dim arbitray() As Double = {0, 0, 1}

        ' Only an exactly vertical member gets the swap. Any nonzero x or y part leaves arbitray
        ' not parallel to zlocal, so ylocal stays nonzero.
        If zlocal(0) = 0.0# And zlocal(1) = 0.0# And (zlocal(2) = 1.0# Or zlocal(2) = -1.0#) Then ' oriented parallel to the z-axis
            arbitray = {-1, 0, 0}    ' the ylocal is parallel to x axis
        End If

        ' This removes arbitray's part along zlocal, so ylocal ends up square to the member.
        ' Example: from (0,0,0) to (3,0,4) gives zlocal = (0.6,0,0.8) and a dot product of 0.8, so
        ' ylocal = (-0.48,0,0.36), which becomes (-0.8,0,0.6) after dividing by 0.6.
        ylocal(0) = arbitray(0) - zlocal(0) * dotproduct3D(arbitray, zlocal) ' ylocal = xlocal x zlocal 
        ylocal(1) = arbitray(1) - zlocal(1) * dotproduct3D(arbitray, zlocal) ' ylocal = xlocal x zlocal
        ylocal(2) = arbitray(2) - zlocal(2) * dotproduct3D(arbitray, zlocal) ' ylocal = xlocal x zlocal

        Dim div = Math.Sqrt(ylocal(0) ^ 2 + ylocal(1) ^ 2 + ylocal(2) ^ 2)
        ylocal(0) /= div
        ylocal(1) /= div
        ylocal(2) /= div

        ' c) calculation of xlocal vector
        xlocal = crossproduct3D(ylocal, zlocal)

    End Sub
    ''' <summary>
    ''' vertexid, indexid and wireindexid are running offsets that this call advances.
    ''' connectWithPrevious may be True only when a section was written just before.
    ''' </summary>
    Sub calcSection3D(graphics As GraphicsObjectInt, xc As Double, yc As Double, zc As Double, connectWithPrevious As Boolean, lcx() As Double, lcy() As Double, lcz() As Double, thetax As Double, thetay As Double, thetaz As Double, wireOffset As Double, color As Color, ByRef vertexid As Integer, ByRef indexid As Integer, ByRef wireindexid As Integer, ByRef nsec() As Single)
        ' calculation of the normal section  vector
        normalizeVector(nsec)

        ' calculation of he vertices
        Dim vertices() As Single = SectionVerticesCir(xc, yc, zc, lcx, lcy, lcz, thetax, thetay, thetaz)

        ' calculation of the colors
        Dim colors() As Single = SectionColorsCir(color)

        'calculation of the section normals
        Dim normals() As Single = SectionNormalsCir(vertices, xc, yc, zc, nsec)

        Dim ind() As Integer
        Dim wireind() As Integer

        For i As Integer = 0 To vertices.GetUpperBound(0)
            graphics.vertices(vertexid + i) = vertices(i)
            graphics.Wirevertices(vertexid + i) = vertices(i) ' for the black wire
            graphics.colors(vertexid + i) = colors(i)
            graphics.normals(vertexid + i) = normals(i)
        Next

        ' calculation indices
        ind = SectionIndicesCir(vertexid / 3, connectWithPrevious)
        ' vertexid counts floats, so vertexid / 3 is this section's first vertex number. It is 0,
        ' then 33, and always whole because each section adds 99 floats.
        For i As Integer = 0 To ind.GetUpperBound(0)
            graphics.indices(indexid + i) = ind(i)
        Next
        ' calcultion indices of the wire thick lines
        wireind = WireIndicesCir(vertexid / 3, connectWithPrevious)
        For i As Integer = 0 To wireind.GetUpperBound(0)
            graphics.Wireindices(wireindexid + i) = wireind(i)
        Next

        ' vertexid*3 because of x,y,z per vertex
        vertexid = vertexid + vertices.GetUpperBound(0) + 1
        ' After the first section indexid is 48, after the second it is 192.
        indexid = indexid + ind.GetUpperBound(0) + 1
        wireindexid = wireindexid + wireind.GetUpperBound(0) + 1
    End Sub

    ' calculating the auxilliary angle theta between the global Z, Y GCS and the element
    Sub CalculateThetaCoord(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double, ByRef thetax As Double, ByRef thetaz As Double, ByRef thetay As Double)
        '*****transformation angles for creating the section cord
        Dim yaxis() As Double, zaxis() As Double, local() As Double
        Dim lenlcs As Double, lenglobal As Double
        Dim lenz As Double, leny As Double

        If y2 = y1 And z2 = z1 Then ' beam parallel to x global axes
            ' y-axis is parallel to global Y thetax=90grad and thetaz=90grad
            If x2 > x1 Then
                thetay = Math.PI / 2
                thetaz = Math.PI / 2
            Else
                thetay = -Math.PI / 2
                thetaz = Math.PI / 2
            End If
            Exit Sub
        End If

        yaxis = {0, y2 - y1, z2 - z1} ' yaxis vector
        zaxis = {0, 0, 1}
        local = {x2 - x1, y2 - y1, z2 - z1} ' local coordinate system vector (the x,y,z positions of the nodes are determined

        lenlcs = Math.Sqrt(yaxis(0) ^ 2 + yaxis(1) ^ 2 + yaxis(2) ^ 2)
        leny = 1                ' global coordinate system y yaxis unitary vector ('1,0,0)
        lenglobal = Math.Sqrt(local(0) ^ 2 + local(1) ^ 2 + local(2) ^ 2)

        ' Calculation of the theta coord angle
        thetaz = Math.Acos((yaxis(0) * local(0) + yaxis(1) * local(1) + yaxis(2) * local(2)) / (lenlcs * lenglobal))

        ' if the local coordinate system of the element (x2-x1,y2-y1,z2-z1) is parallel to the z axis (0,0,1) or (0,0,-1) then exit sub because the thetax should not be calculated
        ' because this axis for elements parallel to (0,0,0), (o,0,-1) already is rotated
        ' because thetaz is not needed here
        ' calculation viz global Y
        lenz = 1           ' global coordinate system z yaxis unitary vector ('0,0,1)
        thetax = Math.Acos((yaxis(0) * zaxis(0) + yaxis(1) * zaxis(1) + yaxis(2) * zaxis(2)) / (lenlcs * lenz))
        Exit Sub

    End Sub

    '*****create the section vertices with normals pointing outward
    Public Function SectionVerticesCir(ByVal xc, ByVal yc, ByVal zc, _
                                       ByVal xl, ByVal yl, ByVal zl, _
                                       Optional ByVal thetax = 0, _
                                       Optional ByVal thetay = 0, Optional ByVal thetaz = 0)
        Dim vertices((Ngon * 2 + 1) * 3 - 1) As Single    ' x,y,z
        Dim verticestrans((vertices.GetUpperBound(0))) As Single

        ' defining graphic vertices
        ' First row of cylinder Vertices
        For i As Integer = 0 To Ngon - 1

            ' Vertex 0 sits at (0, D/2) on local y, and each step turns by 2*pi/Ngon, 22.5 degrees
            ' for 16. Vertex Ngon is never written and stays at the origin as the cap centre.
            vertices(3 * (i) + 0) = (D / 2 * Math.Sin(i * 2 * Math.PI / (Ngon)))
            vertices(3 * (i) + 1) = (D / 2 * Math.Cos(i * 2 * Math.PI / (Ngon)))
            vertices((3 * (i) + 2)) = 0

        Next
        ' Second row of cylinder Vertices
        For i As Integer = Ngon + 1 To Ngon * 2 'start of the second row
            ' The second ring repeats the first ring's positions. Each rim point then has two
            ' vertices, one carrying the normal from ns and one carrying a radial normal.
            vertices(3 * (i) + 0) = (D / 2 * Math.Sin((i - Ngon - 1) * 2 * Math.PI / (Ngon)))
            vertices(3 * (i) + 1) = (D / 2 * Math.Cos((i - Ngon - 1) * 2 * Math.PI / (Ngon)))
            vertices((3 * (i) + 2)) = 0

        Next

        ' translating and rotating graphics
        For i As Integer = 1 To vertices.GetUpperBound(0) / 3
            ' The bound is 98 / 3 = 32.67, which VB rounds to 33 for the Integer loop, so i runs 1
            ' to 33 and all 33 vertices are turned. The angle goes in the thetaz slot, so the ring
            ' turns about the member axis before it is placed.
            rotatePoint(vertices((3 * (i - 1))), vertices((3 * (i - 1) + 1)), vertices((3 * (i - 1) + 2)), 0, 0, 0, 0, 0, Me.angle)
        Next
        ' rotatinglocal coordinate system
        For i As Integer = 0 To verticestrans.GetUpperBound(0) / 3 - 1
            ' xl, yl and zl act as the columns of the rotation, then the end node is added. Local
            ' z is 0, so the ring lies in the plane through the node square to the member. The
            ' bound 98 / 3 - 1 rounds to 32, which covers vertices 0 to 32.
            verticestrans(3 * i + 0) = vertices(3 * i + 0) * xl(0) + vertices(3 * i + 1) * yl(0) + vertices(3 * i + 2) * zl(0) + xc
            verticestrans(3 * i + 1) = vertices(3 * i + 0) * xl(1) + vertices(3 * i + 1) * yl(1) + vertices(3 * i + 2) * zl(1) + yc
            verticestrans(3 * i + 2) = vertices(3 * i + 0) * xl(2) + vertices(3 * i + 1) * yl(2) + vertices(3 * i + 2) * zl(2) + zc
        Next

        ' rotating around the section centre
        For i As Integer = 1 To verticestrans.GetUpperBound(0) / 3
            ' An angle of zero skips its rotation, so with all three at zero the points stay where
            ' they are.
            rotatePoint(verticestrans((3 * (i - 1))), verticestrans((3 * (i - 1) + 1)), verticestrans((3 * (i - 1) + 2)), xc, yc, zc, thetax, thetay, thetaz)
        Next

        Return verticestrans
    End Function

    '******coloring the section vertices
    Public Function SectionColorsCir(ByVal color As System.Drawing.Color)
        Dim colorsE((Ngon * 2 + 1) * 3 - 1) As Single

        'coloring each section
        For i As Integer = 1 To Ngon * 2 + 1
            ' This scales 0 to 255 channels to the 0 to 1 range. Every vertex of one section gets
            ' the same colour.
            colorsE((3 * i - 3)) = color.R / 255.0#
            colorsE((3 * i - 2)) = color.G / 255.0#
            colorsE((3 * i - 1)) = color.B / 255.0#
        Next
        Return colorsE
    End Function

    '******making the section's normals
    ' the x coordinate on the vertices parameter note should use only for excluding the end vertices 0 , vertices.getUpperbound(0)
    Public Function SectionNormalsCir(ByVal vertices, ByVal xc, ByVal yc, ByVal zc, ByVal ns)
        Dim normals((Ngon * 2 + 1) * 3 - 1) As Single

        ' allocating the section's normals to the cylinder's vertices = normal
        For i As Integer = 0 To Ngon
            ' Vertices 0 to Ngon take the vector passed as ns, including the centre vertex.
            normals(3 * i + 0) = ns(0)
            normals(3 * i + 1) = ns(1)
            normals(3 * i + 2) = ns(2)
        Next
        ' allocating the cylinder's vertices normal 
        For i As Integer = Ngon + 1 To Ngon * 2 ' including the middle knot line
            ' This is the outward radial direction. With D = 0 the vector is zero and the normal
            ' becomes NaN.
            Dim nc() As Single = New Single() {vertices(3 * i + 0) - xc, vertices(3 * i + 1) - yc, vertices(3 * i + 2) - zc}
            normalizeVector(nc)
            normals(3 * i + 0) = nc(0)
            normals(3 * i + 1) = nc(1)
            normals(3 * i + 2) = nc(2)
        Next

        Return normals
    End Function

    '******normalizing normal vectors
    Sub normalizeVector(ByRef n() As Single)
        ' normalising normal vectors
        Dim div As Single = Math.Sqrt(n(0) ^ 2 + n(1) ^ 2 + n(2) ^ 2)
        ' A zero-length vector gives NaN components.
        n(0) /= div
        n(1) /= div
        n(2) /= div
    End Sub

    ' ******position components 
    Public Function SectionIndicesCir(ByVal vertexId As Integer, ByVal connectwithPrev As Boolean)
        Dim indices() As Integer


        'positions connecting previous vertices
        If connectwithPrev = True Then
            ReDim indices(3 * Ngon + 6 * Ngon - 1) ' creating an empty vector
            Dim nosecv As Integer = Ngon + 1 + Ngon ' number of vertices of one section
            Dim nointv As Integer = Ngon + 1 ' number of intrvertices, when Ngon=5  we have 6 intermediate vertices because of the closed section shape
            For i = 0 To Ngon - 2 ' first part has Ngon-1 sections to create
                'first in triangle
                indices(i * 3 + 0) = vertexId + i
                'second in triangle
                indices(i * 3 + 1) = vertexId + Ngon
                'third in triangle
                indices(i * 3 + 2) = vertexId + i + 1
            Next

            'completing last points connecting first and last vertices
            'Figure 02 from pdf explanation
            indices((Ngon - 1) * 3 + 0) = vertexId + Ngon - 1
            ' The last fan triangle wraps from vertex Ngon - 1 back to vertex 0.
            indices((Ngon - 1) * 3 + 1) = vertexId + Ngon
            indices((Ngon - 1) * 3 + 2) = vertexId + 0

            For i As Integer = 0 To Ngon - 2
                'figure 1 in pdf triangles
                '1st  up part of the triangle
                indices((i + Ngon) * 3 + 0) = vertexId + i + nointv
                '2 up left part of the triangle
                indices((i + Ngon) * 3 + 1) = vertexId + i - nosecv + nointv
                '3 up right part of the triangle
                indices((i + Ngon) * 3 + 2) = vertexId + i + 1 + nointv
            Next
            'figure 02 pdf  1st-last triangles
            '1 up part of the triangle
            indices((2 * Ngon - 1) * 3 + 0) = vertexId + Ngon - 1 + nointv
            '2 up left part of the triangle
            indices((2 * Ngon - 1) * 3 + 1) = vertexId + Ngon - 1 - nosecv + nointv
            '3 up right part of the triangle
            indices((2 * Ngon - 1) * 3 + 2) = vertexId + 0 + nointv

            'figure 3 tiangle surfaces
            For i As Integer = 0 To Ngon - 2
                'first part of the triangle
                indices((i + 2 * Ngon) * 3 + 0) = vertexId + i - nosecv + nointv
                'first part of the triangle
                indices((i + 2 * Ngon) * 3 + 1) = vertexId + i + 1 + nointv
                'first part of the triangle
                indices((i + 2 * Ngon) * 3 + 2) = vertexId + i + 1 - nosecv + nointv
            Next
            'figure 03 pdf last triangle region
            'first part of the triangle
            indices((3 * Ngon - 1) * 3 + 0) = vertexId + Ngon - 1 - nosecv + nointv
            'first part of the triangle
            indices((3 * Ngon - 1) * 3 + 1) = vertexId + 0 + nointv
            'first part of the triangle
            indices((3 * Ngon - 1) * 3 + 2) = vertexId + 0 - nosecv + nointv
        Else
            ' An unconnected section gets only its cap fan around the centre vertex vertexId +
            ' Ngon.
            ReDim indices(3 * Ngon - 1)
            For i As Integer = 0 To Ngon - 2
                indices(i * 3 + 0) = vertexId + i
                indices(i * 3 + 1) = vertexId + Ngon
                indices(i * 3 + 2) = vertexId + i + 1
            Next

            'completing last points
            indices((Ngon - 1) * 3 + 0) = vertexId + Ngon - 1
            indices((Ngon - 1) * 3 + 1) = vertexId + Ngon
            indices((Ngon - 1) * 3 + 2) = vertexId + 0

        End If
        Return indices
    End Function

    '***********wire indices ************ for the black wire lines of the beam
    Function WireIndicesCir(ByVal vertexId As Integer, ByVal connectwithPrev As Boolean)
        ' The outline is the closed loop of the first Ngon vertices. It uses the same numbering as
        ' vertices because Wirevertices is a copy of them.
        Dim wireindices(Ngon * 2 - 1) As Integer

        For i As Integer = 0 To Ngon - 2 ' put 0 to ngon -2 because in first region create the rectangle vertices
            wireindices((i) * 2 + 0) = vertexId + i
            wireindices((i) * 2 + 1) = vertexId + i + 1
        Next
        'completing last points
        wireindices((Ngon - 1) * 2 + 0) = vertexId + Ngon - 1
        ' This closing segment joins the last rim vertex back to vertex 0.
        wireindices((Ngon - 1) * 2 + 1) = vertexId + 0

        Return wireindices
    End Function

    '******rotate and translate the beam to initial coordinates 
    Sub rotatePoint(ByRef x, ByRef y, ByRef z, ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz)
        '**** rotate coordinates around z axis 
        '     then around y axis 
        '     then around x axis
        '   and the translate
        '       at the given coordinates xc, yc, zc
        Dim x1, y1, z1 As Single

        ' Shifting to the centre first makes the rotations turn about (xc, yc, zc) instead of the
        ' origin.
        x = x - xc
        y = y - yc
        z = z - zc
        '****rotate around z axis
        If thetaz <> 0 Then
            ' x1 and y1 hold the results so both formulas use the old x and y.
            x1 = x * Math.Cos(thetaz) - y * Math.Sin(thetaz)
            y1 = x * Math.Sin(thetaz) + y * Math.Cos(thetaz)
            x = x1
            y = y1
        End If
        '****rotate around y axis
        If thetay <> 0 Then
            z1 = z * Math.Cos(thetay) - x * Math.Sin(thetay)
            x1 = z * Math.Sin(thetay) + x * Math.Cos(thetay)
            x = x1
            z = z1
        End If
        '****rotate around x axis
        If thetax <> 0 Then
            y1 = y * Math.Cos(thetax) - z * Math.Sin(thetax)
            z1 = y * Math.Sin(thetax) + z * Math.Cos(thetax)
            z = z1
            y = y1
        End If
        ' translations
        x = x + xc
        y = y + yc
        z = z + zc
    End Sub

End Class
