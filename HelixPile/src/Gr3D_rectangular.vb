''' <summary>
''' Builds a render mesh for a straight beam with a rectangular cross-section between two points,
''' returned as a GraphicsObjectInt with faces and wire lines. FunDrawRecNew sizes the arrays,
''' derives a local axis frame with calcLocalCoordinates, then calls calcSection3D once per end.
''' Each call places twelve vertices for one end section and appends face and wire indices, and the
''' second call links back to the first through a fixed offset of twelve vertices. Running counters
''' passed by reference carry the write positions from the first call to the second. Each end
''' section gets its own color.
''' </summary>
Public Class Gr3D_rectangular
    Inherits Graphics3DbeamSection
    ''' <summary>
    ''' Width along the local x axis before the angle rotation; passed to FunDrawRecNew as Bx.
    ''' </summary>
    Dim sectionW As Double
    ''' <summary>
    ''' Depth along the local y axis; passed to FunDrawRecNew as By.
    ''' </summary>
    Dim H As Double
    ''' <summary>
    ''' Rotation of the rectangle about the beam axis, in radians, applied to every section corner
    ''' before it is moved into place.
    ''' </summary>
    Dim angle As Double
    Sub New(ByRef w As Double, ByRef H As Double, ByRef angle As Double, ByRef colorS As Color)
        Me.sectionW = w
        Me.H = H
        Me.angle = angle
        Me.colorS = colorS
    End Sub
    ''' <summary>
    ''' Both end sections take the stored colorS, and the wire offset is 0.
    ''' </summary>
    Public Overrides Function createGraphics(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double)
        Return FunDrawRecNew(sectionW, H, colorS, colorS, x1, y1, z1, x2, y2, z2, 0)
    End Function
    ''' <summary>
    ''' The end at (x1,y1,z1) gets color1 and the end at (x2,y2,z2) gets color2, each on all twelve
    ''' vertices of its section.
    ''' </summary>
    Public Overrides Function createGraphicsColor(ByRef color1 As Color, ByRef color2 As Color, ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double)
        Return FunDrawRecNew(sectionW, H, color1, color2, x1, y1, z1, x2, y2, z2, 0)
    End Function
    Public Function FunDrawRecNew(ByRef Bx As Double, ByRef By As Double, ByRef color1 As Color, ByRef color2 As Color, ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double, ByRef wireoffset As Double)
        Dim graphics As New GraphicsObjectInt
        Dim crosssecnumber As Integer = 2
        Dim verticesnumber As Integer = 36
        Dim connectionnumber As Integer = 4
        Dim wireconnectionnumber As Integer = 16
        Dim wiresectionconnections As Integer = 8
        Dim wiretotalconnections As Integer = 8
        ' The sizes follow from two end sections of twelve vertices each: four cap corners plus
        ' eight side-face copies, at three values per vertex, give 72 entries. The face indices
        ' hold two caps of 4 plus four side groups of 4, 24 in all. The wire indices hold two
        ' outlines of 8 plus 8 for the four lengthwise edges, also 24.
        ReDim graphics.vertices(crosssecnumber * verticesnumber - 1)
        ReDim graphics.Wirevertices(crosssecnumber * verticesnumber - 1)
        ReDim graphics.colors(crosssecnumber * verticesnumber - 1)
        ReDim graphics.normals(crosssecnumber * verticesnumber - 1)
        ReDim graphics.indices(crosssecnumber * connectionnumber + (crosssecnumber - 1) * wireconnectionnumber - 1)
        ReDim graphics.Wirecolors(crosssecnumber * verticesnumber - 1)
        ReDim graphics.Wireindices(crosssecnumber * wiresectionconnections + (crosssecnumber - 1) * wiretotalconnections - 1)
        Dim vertexid As Integer = 0
        Dim indexid As Integer = 0
        Dim wireindexid As Integer = 0
        ' These are never assigned here, so they reach calcSection3D as zero and the twist about
        ' the axis comes only from the angle field.
        Dim thetax, thetay, thetaz As Double

        Dim lcx(2) As Double
        Dim lcy(2) As Double
        Dim lcz(2) As Double
        ' calcLocalCoordinates replaces lcx and lcz with new arrays through ByRef, but fills lcy
        ' in place, so lcy must already have its three slots.
        calcLocalCoordinates(lcx, lcy, lcz, x1, y1, z1, x2, y2, z2)
        ' The first end must pass False, or its indices would point 12 vertices below 0. nsec is
        ' the outward cap normal: from end 2 to end 1 at end 1, and from end 1 to end 2 at end 2.
        ' Each call gets a new array because calcSection3D normalizes it in place.
        calcSection3D(graphics, Bx, By, x1, y1, z1, False, lcx, lcy, lcz, thetax, thetay, thetaz, wireoffset, color1, vertexid, indexid, wireindexid, New Single() {x1 - x2, y1 - y2, z1 - z2})
        ' By now vertexid is 36, so this section's indices start at vertex 12, and its side faces
        ' and lengthwise wires reach back to vertices 0 to 11 of the first end.
        calcSection3D(graphics, Bx, By, x2, y2, z2, True, lcx, lcy, lcz, thetax, thetay, thetaz, wireoffset, color2, vertexid, indexid, wireindexid, New Single() {x2 - x1, y2 - y1, z2 - z1})
        Return graphics

    End Function
    ''' <summary>
    ''' Builds a right-handed unit frame with local z along the member. Local y is a reference
    ''' vector with its component along z removed and then normalized. Local x is the cross product
    ''' of y and z.
    ''' </summary>
    Sub calcLocalCoordinates(ByRef xlocal() As Double, ByRef ylocal() As Double, ByRef zlocal() As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double)

        'calculate z unitvector
        Dim dd As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2 + (z2 - z1) ^ 2) 'distance between the two 
        ' Two coincident end points make dd zero, so every component becomes NaN.
        zlocal = {(x2 - x1) / dd, (y2 - y1) / dd, (z2 - z1) / dd} 'unit vector in z direction

        'calcuate y unitvector
        Dim globalyvector() As Double = {0.0, 0.0, 1.0}
        ' For a member exactly along global z, the reference would be parallel to z and y would
        ' have zero length, so the reference switches to (-1,0,0). The test is exact, so a
        ' slightly tilted member keeps (0,0,1). Example: (0,0,0) to (0,0,3) gives z=(0,0,1) and
        ' y=(-1,0,0).
        If zlocal(0) = 0.0 And zlocal(1) = 0.0 And (zlocal(2) = 1.0 Or zlocal(2) = -1.0) Then
            globalyvector = {-1.0, 0.0, 0.0}
        End If
        'global vector minus projection of global vector on element. Projection is: (unitmember dotproduct globalvector) * unitmember
        ylocal(0) = globalyvector(0) - zlocal(0) * LinearAlgebra3D.dotproduct3D(globalyvector, zlocal)
        ylocal(1) = globalyvector(1) - zlocal(1) * LinearAlgebra3D.dotproduct3D(globalyvector, zlocal)
        ylocal(2) = globalyvector(2) - zlocal(2) * LinearAlgebra3D.dotproduct3D(globalyvector, zlocal)
        Dim dum2 As Double = Math.Sqrt(ylocal(0) ^ 2 + ylocal(1) ^ 2 + ylocal(2) ^ 2)
        ylocal(0) /= dum2
        ylocal(1) /= dum2
        ylocal(2) /= dum2
        'make righthanded set
        xlocal = LinearAlgebra3D.crossproduct3D(ylocal, zlocal)
    End Sub

    ''' <summary>
    ''' Writes one end section into the shared arrays at the positions held by vertexid, indexid and
    ''' wireindexid, then advances those counters. connectWithPrevious must be False only for the
    ''' first section, since the linking indices subtract twelve from this section's first vertex.
    ''' </summary>
    Sub calcSection3D(ByVal graphics As GraphicsObjectInt, ByVal Bx As Double, ByVal By As Double, ByVal xc As Double, ByVal yc As Double, ByVal zc As Double, ByVal connectWithPrevious As Boolean, ByVal lcx() As Double, ByVal lcy() As Double, ByVal lcz() As Double, ByVal thetax As Double, ByVal thetay As Double, ByVal thetaz As Double, ByVal wireOffset As Double, ByVal color As Color, ByRef vertexid As Integer, ByRef indexid As Integer, ByRef wireindexid As Integer, ByRef nsec() As Single)

        'normalize the section normal vector
        normalizeVector(nsec)

        'calculate the vertices in the original global coordinate system (neglecting that it is not lying in xy plane)
        Dim sectionvertices() As Single = SectionVerticesHS(xc, yc, zc, Bx, By, lcx, lcy, lcz, thetax, thetay, thetaz)
        Dim sectioncolors() As Single = SectionColorsHS(color)
        ' Colors and normals are built per vertex in the same order as the twelve section
        ' vertices, so index i in all three arrays describes the same corner.
        Dim sectionnormals() As Single = SectionNormalsHS(sectionvertices, nsec)
        'assign the new vertices and colors...
        For i As Integer = 0 To sectionvertices.GetUpperBound(0)
            graphics.vertices(vertexid + i) = sectionvertices(i)
            graphics.Wirevertices(vertexid + i) = sectionvertices(i)
            graphics.colors(vertexid + i) = sectioncolors(i)
            graphics.normals(vertexid + i) = sectionnormals(i)
        Next
        'assign the new indices...
        Dim tempindex() As Integer = SectionIndicesHS(vertexid / 3, connectWithPrevious)
        ' vertexid counts single values, so dividing by 3 gives the index of this section's first
        ' vertex: 0 for the first end and 12 for the second.
        For i As Integer = 0 To tempindex.GetUpperBound(0)
            graphics.indices(indexid + i) = tempindex(i)
        Next
        Dim tempwireindex() As Integer = WireIndicesHS(vertexid / 3, connectWithPrevious)
        For i As Integer = 0 To tempwireindex.GetUpperBound(0)
            graphics.Wireindices(wireindexid + i) = tempwireindex(i)
        Next
        ' Each counter moves by what was just written: 36 values, then 4 or 20 face indices and 8
        ' or 16 wire indices. After both ends they reach 72, 24 and 24, exactly filling the
        ' arrays.
        vertexid += sectionvertices.GetUpperBound(0) + 1
        indexid += tempindex.GetUpperBound(0) + 1
        wireindexid += tempwireindex.GetUpperBound(0) + 1
    End Sub
    ''' <summary>
    ''' Computes angles from the member direction. For a member along global x, thetay is plus or
    ''' minus π/2 by direction, thetaz is π/2, and thetax is left untouched. Otherwise thetaz is the
    ''' angle between the member and its projection on the yz plane, and thetax is the angle between
    ''' that projection and global z. The parameter order is thetax, thetaz, thetay.
    ''' </summary>
    Sub CalculateThetaCoord(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double, ByRef thetax As Double, ByRef thetaz As Double, ByRef thetay As Double)
        If y2 = y1 And z2 = z1 Then

            If x2 > x1 Then
                thetay = Math.PI / 2
                thetaz = Math.PI / 2
            Else
                thetay = -Math.PI / 2
                thetaz = Math.PI / 2
            End If
        Else
            ' Example: (0,0,0) to (1,0,1) projects to (0,0,1), so thetaz = acos(1/√2) = π/4 and
            ' thetax = acos(1) = 0.
            Dim localyvector() As Double = {0.0, y2 - y1, z2 - z1}
            Dim globalrefvector() As Double = {0.0, 0.0, 1.0}
            Dim elementvector() As Double = {x2 - x1, y2 - y1, z2 - z1}
            Dim localydenom As Double = Math.Sqrt(localyvector(0) ^ 2 + localyvector(1) ^ 2 + localyvector(2) ^ 2)
            Dim globalrefdenom As Double = 1
            Dim elementdenom As Double = Math.Sqrt(elementvector(0) ^ 2 + elementvector(1) ^ 2 + elementvector(2) ^ 2)
            thetaz = Math.Acos((localyvector(0) * elementvector(0) + localyvector(1) * elementvector(1) + localyvector(2) * elementvector(2)) / (localydenom * elementdenom))
            thetax = Math.Acos((localyvector(0) * globalrefvector(0) + localyvector(1) * globalrefvector(1) + localyvector(2) * globalrefvector(2)) / (localydenom * globalrefdenom))
        End If
    End Sub
    ''' <summary>
    ''' Returns twelve corners of a section centered at (xc,yc,zc). They are first rotated by angle
    ''' in the local plane, then mapped onto the local axes xl, yl and zl and shifted to the center,
    ''' then rotated about the center by the theta angles.
    ''' </summary>
    Function SectionVerticesHS(ByVal xc, ByVal yc, ByVal zc, ByVal Bx, ByVal By, ByVal xl, ByVal yl, ByVal zl, Optional ByVal thetax = 0, Optional ByVal thetay = 0, Optional ByVal thetaz = 0)
        ' Corners 0 to 3 form the cap. Corners 4 to 11 repeat corners in pairs, one pair per side
        ' face (local -y, +x, +y, -x), so each face can carry its own normal.
        Dim sectionpoints() As Single = {-Bx / 2, -By / 2, 0, Bx / 2, -By / 2, 0, Bx / 2, By / 2, 0, -Bx / 2, By / 2, 0, -Bx / 2, -By / 2, 0, Bx / 2, -By / 2, 0, Bx / 2, -By / 2, 0, Bx / 2, By / 2, 0, Bx / 2, By / 2, 0, -Bx / 2, By / 2, 0, -Bx / 2, By / 2, 0, -Bx / 2, -By / 2, 0}
        Dim sectionPointsRotated(sectionpoints.GetUpperBound(0)) As Single
        ' 35 / 3 is about 11.67, which the Integer conversion rounds to 12, so the loop covers all
        ' twelve points.
        Dim nrPoints As Integer = sectionpoints.GetUpperBound(0) / 3
        'rotate the points along the angle
        For i As Integer = 1 To nrPoints
            rotatePoint(sectionpoints(3 * (i - 1)), sectionpoints(3 * (i - 1) + 1), sectionpoints(3 * (i - 1) + 2), 0, 0, 0, 0, 0, angle)
        Next
        'first rotate and put in the beam direction
        Dim nrpoints2 As Integer = sectionPointsRotated.GetUpperBound(0) / 3 - 1
        ' nrpoints2 rounds 10.67 to 11, so this loop also covers points 0 to 11. Local z is 0 for
        ' every point, so the section lies in the plane normal to the member.
        For i As Integer = 0 To nrpoints2
            sectionPointsRotated(3 * i + 0) = sectionpoints(3 * i + 0) * xl(0) + sectionpoints(3 * i + 1) * yl(0) + sectionpoints(3 * i + 2) * zl(0) + xc
            sectionPointsRotated(3 * i + 1) = sectionpoints(3 * i + 0) * xl(1) + sectionpoints(3 * i + 1) * yl(1) + sectionpoints(3 * i + 2) * zl(1) + yc
            sectionPointsRotated(3 * i + 2) = sectionpoints(3 * i + 0) * xl(2) + sectionpoints(3 * i + 1) * yl(2) + sectionpoints(3 * i + 2) * zl(2) + zc
        Next

        'then rotate around the beam
        For i As Integer = 1 To nrPoints
            rotatePoint(sectionPointsRotated(3 * (i - 1)), sectionPointsRotated(3 * (i - 1) + 1), sectionPointsRotated(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
        Next

        Return sectionPointsRotated
    End Function

    ''' <summary>
    ''' Repeats the color as floats from 0 to 1 for all twelve vertices; for example, an R of 128
    ''' becomes about 0.502.
    ''' </summary>
    Function SectionColorsHS(ByVal color As System.Drawing.Color)

        Dim Colors(35) As Single
        Dim i As Integer : For i = 1 To 12
            Colors(3 * i - 3) = CInt(color.R) / 255.0
            Colors(3 * i - 2) = CInt(color.G) / 255.0
            Colors(3 * i - 1) = CInt(color.B) / 255.0
        Next
        Return Colors

    End Function
    ''' <summary>
    ''' Side normals come from the section's own edges. Corner 3 minus corner 0 points along local
    ''' +y, and corner 1 minus corner 0 points along local +x. After normalization the four side
    ''' pairs get -y, +x, +y and -x, all facing outward, while the four cap vertices take nsec.
    ''' Because the vertices are already rotated, the normals follow the angle too.
    ''' </summary>
    Function SectionNormalsHS(ByRef vert() As Single, ByRef nsec() As Single)
        Dim tempv1(2) As Single
        Dim tempv2(2) As Single
        Dim tempv3(2) As Single
        Dim tempv4(2) As Single
        tempv1 = {vert(9) - vert(0), vert(10) - vert(1), vert(11) - vert(2)}
        tempv2 = {-tempv1(0), -tempv1(1), -tempv1(2)}
        tempv3 = {vert(3) - vert(0), vert(4) - vert(1), vert(5) - vert(2)}
        tempv4 = {-tempv3(0), -tempv3(1), -tempv3(2)}
        normalizeVector(tempv1)
        normalizeVector(tempv2)
        normalizeVector(tempv3)
        normalizeVector(tempv4)
        Dim normals() As Single = {nsec(0), nsec(1), nsec(2), nsec(0), nsec(1), nsec(2), nsec(0), nsec(1), nsec(2), nsec(0), nsec(1), nsec(2), tempv2(0), tempv2(1), tempv2(2), tempv2(0), tempv2(1), tempv2(2), tempv3(0), tempv3(1), tempv3(2), tempv3(0), tempv3(1), tempv3(2), tempv1(0), tempv1(1), tempv1(2), tempv1(0), tempv1(1), tempv1(2), tempv4(0), tempv4(1), tempv4(2), tempv4(0), tempv4(1), tempv4(2)}
        Return normals
    End Function
    ''' <summary>
    ''' Divides in place; a zero vector, as from a zero width or depth, gives NaN components.
    ''' </summary>
    Sub normalizeVector(ByRef n() As Single)
        Dim dum As Single = Math.Sqrt(n(0) ^ 2 + n(1) ^ 2 + n(2) ^ 2)
        n(0) /= dum
        n(1) /= dum
        n(2) /= dum
    End Sub
    ''' <summary>
    ''' Returns groups of four vertex indices. Without linking there is only the cap; with linking
    ''' there is the cap plus four side groups that join pairs of this section to the same pairs
    ''' twelve vertices back. For example, vertexId 12 gives 16, 17, 5, 4 for the local -y face.
    ''' </summary>
    Function SectionIndicesHS(ByVal vertexId As Integer, ByVal connectwithPrev As Boolean)
        Dim dz As Integer = 12
        If connectwithPrev = True Then
            Return {vertexId + 0, vertexId + 1, vertexId + 2, vertexId + 3, vertexId + 4, vertexId + 5, vertexId + 5 - dz, vertexId + 4 - dz, vertexId + 6, vertexId + 7, vertexId + 7 - dz, vertexId + 6 - dz, vertexId + 8, vertexId + 9, vertexId + 9 - dz, vertexId + 8 - dz, vertexId + 10, vertexId + 11, vertexId + 11 - dz, vertexId + 10 - dz}
        Else
            Return {vertexId + 0, vertexId + 1, vertexId + 2, vertexId + 3}
        End If
    End Function
    ''' <summary>
    ''' Returns line pairs: the cap outline 0-1, 1-2, 2-3 and 3-0. When linking, it adds one
    ''' lengthwise edge from each cap corner to the matching corner twelve vertices back, for
    ''' example 12-0 and 13-1.
    ''' </summary>
    Function WireIndicesHS(ByVal vertexId As Integer, ByVal connectwithPrev As Boolean)
        Dim dz As Integer = 12
        If connectwithPrev = True Then
            Return {vertexId + 0, vertexId + 1, vertexId + 1, vertexId + 2, vertexId + 2, vertexId + 3, vertexId + 3, vertexId + 0, vertexId + 0, vertexId + 0 - dz, vertexId + 1, vertexId + 1 - dz, vertexId + 2, vertexId + 2 - dz, vertexId + 3, vertexId + 3 - dz}
        Else
            Return {vertexId + 0, vertexId + 1, vertexId + 1, vertexId + 2, vertexId + 2, vertexId + 3, vertexId + 3, vertexId + 0}
        End If
    End Function
    ''' <summary>
    ''' Moves the point so the center is the origin, rotates about z, then y, then x, skipping any
    ''' angle of zero, and moves it back. About z, x' = x cos − y sin and y' = x sin + y cos, so 90°
    ''' maps (1,0) to (0,1). The order matters because the rotations do not commute.
    ''' </summary>
    Sub rotatePoint(ByRef x, ByRef y, ByRef z, ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz)

        x = x - xc
        y = y - yc
        z = z - zc
        Dim dumy As Single
        Dim dumz As Single
        'rotation around z : (reversed)
        If thetaz <> 0 Then
            dumy = x * Math.Cos(thetaz) - y * Math.Sin(thetaz)
            dumz = x * Math.Sin(thetaz) + y * Math.Cos(thetaz)
            x = dumy
            y = dumz
        End If
        'rotation around y : (reversed)
        If thetay <> 0 Then
            dumz = z * Math.Cos(thetay) - x * Math.Sin(thetay)
            dumy = z * Math.Sin(thetay) + x * Math.Cos(thetay)
            x = dumy
            z = dumz
        End If
        'rotation around x : (reversed)
        If thetax <> 0 Then
            dumy = y * Math.Cos(thetax) - z * Math.Sin(thetax)
            dumz = y * Math.Sin(thetax) + z * Math.Cos(thetax)
            z = dumz
            y = dumy
        End If
        x = x + xc
        y = y + yc
        z = z + zc
    End Sub
End Class
