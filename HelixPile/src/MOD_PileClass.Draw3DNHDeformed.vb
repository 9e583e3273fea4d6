' Draws piles in 3D by assembling per-section meshes from DrawSection3D or DrawSection3DPipe into
' one vertex, color and index buffer per tube, which a GraphicsObjectInt then renders.
' draw3dNHdeformed makes one tube for each pile segment in MyPile.Li. Each tube passes through the
' stress points of stage istg whose distance from the centre lies in that segment's range, each
' point moved by its scaled displacement and rotation. drawPipe makes a single straight tube of
' length L from two fixed pipe sections. In both, the first section is drawn with a zero vertex
' offset and no side faces, and each later one is linked to the section before it.
Partial Module MOD_PileClass

    Partial Public Class Pile

        ''' <summary>
        ''' The displacements and rotations of stage istg are multiplied by scale, so scale = 0
        ''' draws the undeformed shape. Segments are drawn one at a time, each with its own
        ''' GraphicsObjectInt.
        ''' </summary>
        Public Sub draw3dNHdeformed(ByVal xc, ByVal yc, ByVal zc, ByVal scale, ByVal istg)

            Dim facetnr As Integer = 0

            For i = 0 To MyPile.Li.Count - 1
                'Pile
                Dim LiindexList As New List(Of Integer)
                ' A point is kept when its straight-line distance from (xc, yc, zc) lies within
                ' [Li, Lf], both ends included. Rounding to 7 decimals keeps points that sit
                ' exactly on a bound, so a point on a bound shared by two segments ends up in both
                ' lists.
                For j = 0 To MyRes.StressPoints(istg).X3D.Count - 1
                    Dim D As Double = Math.Sqrt((MyRes.StressPoints(istg).X3D(j) - xc) ^ 2 + (MyRes.StressPoints(istg).Y3D(j) - yc) ^ 2 + (MyRes.StressPoints(istg).Z3D(j) - zc) ^ 2)
                    If Math.Round(D, 7) >= Math.Round(MyPile.Li(i).Li, 7) And Math.Round(D, 7) <= Math.Round(MyPile.Li(i).Lf, 7) Then
                        LiindexList.Add(j)
                    End If
                Next
                Dim myStorage As New GraphicsObjectInt
                Dim counti = LiindexList.Count
                Dim pilesection = NonHelicalSections(MyPile.Li(i).NonHelicalIndex)
                pilesection.adjustNumVertexes()
                ' Buffers hold one section's floats for each selected point. For example, with 3
                ' points there are 3 cap index sets and 2 side bands between them.
                Dim Sectionvertices(counti * pilesection.numVertex - 1) As Single
                Dim Wirevertices(counti * pilesection.numVertex - 1) As Single
                Dim Sectioncolors(counti * pilesection.numVertex - 1) As Single

                Dim Sectionindices(counti * pilesection.numIndices + (counti - 1) * pilesection.numSideNdices - 1) As Integer

                Dim Wirecolors(counti * pilesection.numVertex - 1) As Single
                Dim Wireindices(counti * pilesection.numWireIndices + (counti - 1) * pilesection.numWireSideIndices - 1) As Integer
                Dim jk As Integer = 0
                Dim jl As Integer = 0
                Dim jj As Integer = 0
                Dim jw As Integer = 0
                ' The first selected point is read without a check, so each segment range must
                ' contain at least one stress point.
                Dim d1x As Double = MyRes.StressPoints(istg).PYpileRES3D(LiindexList(0)).DX
                Dim d1y As Double = MyRes.StressPoints(istg).PYpileRES3D(LiindexList(0)).DY
                Dim d1z As Double = MyRes.StressPoints(istg).PYpileRES3D(LiindexList(0)).DZ
                ' When the pile is not at 90 degrees, the displacement vector is turned about the
                ' origin by (Angle - 90) degrees converted to radians. For example, Angle 60 gives
                ' -30 degrees, which is about -0.5236 rad.
                If Angle() <> 90 Then
                    rotatePoint(d1x, d1y, d1z, 0, 0, 0, 0, (MyPile.Angle - 90) / 360 * 2 * Math.PI, 0)
                End If
                ' Deformed position is the stored point plus the scaled displacement.
                Dim X1 As Double = MyRes.StressPoints(istg).X3D(LiindexList(0)) + scale * d1x
                Dim Y1 As Double = MyRes.StressPoints(istg).Y3D(LiindexList(0)) + scale * d1y
                Dim Z1 As Double = MyRes.StressPoints(istg).Z3D(LiindexList(0)) + scale * d1z

                Dim RX As Double = scale * MyRes.StressPoints(istg).PYpileRES3D(LiindexList(0)).RX
                Dim RY As Double = scale * MyRes.StressPoints(istg).PYpileRES3D(LiindexList(0)).RY
                Dim RZ As Double = scale * MyRes.StressPoints(istg).PYpileRES3D(LiindexList(0)).RZ

                ' The first section uses vertex offset 0 and False, so no side indices link it to
                ' a previous section.
                Dim tempSection As SectionGraphicsStorage = pilesection.DrawSection3D(
            X1, Y1, Z1, 0, False, RX, RY, RZ, facetnr)

                myStorage.renderingStyle = tempSection.renderingstyle
                ' jk and jl advance together because vertices, wire vertices and colors have the
                ' same length for each section.
                For jj1 = 0 To tempSection.Sectionvertices.Count - 1
                    Sectionvertices(jk) = tempSection.Sectionvertices(jj1)
                    Wirevertices(jk) = tempSection.Wirevertices(jj1)
                    jk = jk + 1
                    Sectioncolors(jl) = tempSection.Sectioncolors(jj1)
                    jl = jl + 1
                Next
                For jk1 = 0 To tempSection.Sectionindices.Count - 1
                    Sectionindices(jj) = tempSection.Sectionindices(jk1)
                    jj = jj + 1
                Next
                For jk1 = 0 To tempSection.Wireindices.Count - 1
                    Wireindices(jw) = tempSection.Wireindices(jk1)
                    jw = jw + 1
                Next
                ' Each later point adds a section whose side indices join it to the one before,
                ' building the tube one ring at a time.
                For j = 1 To counti - 1
                    d1x = MyRes.StressPoints(istg).PYpileRES3D(LiindexList(j)).DX
                    d1y = MyRes.StressPoints(istg).PYpileRES3D(LiindexList(j)).DY
                    d1z = MyRes.StressPoints(istg).PYpileRES3D(LiindexList(j)).DZ
                    If Angle() <> 90 Then
                        rotatePoint(d1x, d1y, d1z, 0, 0, 0, 0, (MyPile.Angle - 90) / 360 * 2 * Math.PI, 0)
                    End If
                    X1 = MyRes.StressPoints(istg).X3D(LiindexList(j)) + scale * d1x
                    Y1 = MyRes.StressPoints(istg).Y3D(LiindexList(j)) + scale * d1y
                    Z1 = MyRes.StressPoints(istg).Z3D(LiindexList(j)) + scale * d1z

                    RX = scale * MyRes.StressPoints(istg).PYpileRES3D(LiindexList(j)).RX
                    RY = scale * MyRes.StressPoints(istg).PYpileRES3D(LiindexList(j)).RY
                    RZ = scale * MyRes.StressPoints(istg).PYpileRES3D(LiindexList(j)).RZ
                    ' The offset is numVertex / 3 * j, the index of this section's first vertex,
                    ' because each vertex takes 3 floats. For example, numVertex = 96 and j = 2
                    ' gives 64.
                    tempSection = pilesection.DrawSection3D(
                X1, Y1, Z1, pilesection.numVertex / 3 + pilesection.numVertex / 3 * (j - 1), True, RX, RY, RZ, facetnr)
                    For jj1 = 0 To tempSection.Sectionvertices.Count - 1
                        Sectionvertices(jk) = tempSection.Sectionvertices(jj1)
                        Wirevertices(jk) = tempSection.Wirevertices(jj1)
                        jk = jk + 1
                        Sectioncolors(jl) = tempSection.Sectioncolors(jj1)
                        jl = jl + 1
                    Next
                    For jk1 = 0 To tempSection.Sectionindices.Count - 1
                        Sectionindices(jj) = tempSection.Sectionindices(jk1)
                        jj = jj + 1
                    Next
                    ' Side indices follow the cap indices of the same section in the shared index
                    ' buffer, and jj carries on across sections.
                    For jk1 = 0 To tempSection.SideIndices.Count - 1
                        Sectionindices(jj) = tempSection.SideIndices(jk1)
                        jj = jj + 1
                    Next
                    ' Wire cap outlines are added only for the first section, before this loop,
                    ' and for the last one. Middle sections add only their side wires.
                    If j = counti - 1 Then
                        For jk1 = 0 To tempSection.Wireindices.Count - 1
                            Wireindices(jw) = tempSection.Wireindices(jk1)
                            jw = jw + 1
                        Next
                    End If
                    For jk1 = 0 To tempSection.WireSideIndices.Count - 1
                        Wireindices(jw) = tempSection.WireSideIndices(jk1)
                        jw = jw + 1
                    Next
                Next
                myStorage.vertices = Sectionvertices
                myStorage.Wirevertices = Wirevertices
                myStorage.colors = Sectioncolors
                myStorage.indices = Sectionindices
                myStorage.Wirecolors = Wirecolors
                myStorage.Wireindices = Wireindices
                ' The wireframe is drawn before the filled surfaces.
                myStorage.drawWire()
                myStorage.drawGraphics()
            Next
        End Sub

        ''' <summary>
        ''' D is the outer diameter, and th sets the inner diameter as D - 2*th. The tube runs from
        ''' zc down to zc - L.
        ''' </summary>
        Public Sub drawPipe(ByVal D, ByVal th, ByVal color, ByVal xc, ByVal yc, ByVal zc, ByVal L, ByVal wireoffset)
            Dim myStorage As New GraphicsObjectInt
            'Pile
            Dim counti As Integer = 2
            Dim facetnr As Double = 16
            ' With 16 facets, a section has 96 floats (32 vertices), 64 cap indices and 128 side
            ' indices. Its wire parts are 64 indices for the outline and 32 for the side lines.
            Dim numvertices As Integer = facetnr * 2 * 3
            Dim numtrinagle As Integer = facetnr * 4
            Dim numindices As Integer = facetnr * 8
            Dim numwirevert As Integer = facetnr * 4
            Dim numwireindices As Integer = facetnr * 2

            Dim Sectionvertices(counti * numvertices - 1) As Single
            Dim Wirevertices(counti * numvertices - 1) As Single
            Dim Sectioncolors(counti * numvertices - 1) As Single

            ' With two sections this is 2*64 + 128 = 256 indices. The wire buffer below is 2*64 +
            ' 32 = 160.
            Dim Sectionindices(counti * numtrinagle + (counti - 1) * numindices - 1) As Integer

            Dim Wirecolors(counti * numvertices - 1) As Single
            Dim Wireindices(counti * numwirevert + (counti - 1) * numwireindices - 1) As Integer
            Dim jk As Integer = 0
            Dim jl As Integer = 0
            Dim jj As Integer = 0
            Dim jw As Integer = 0
            ' The top section sits at zc with offset 0 and no side faces.
            Dim tempSection As SectionGraphicsStorage = DrawSection3DPipe(
                    D, D - 2 * th, color, xc, yc, zc, 0, False, 0, 0, 0, wireoffset, facetnr)
            myStorage.renderingStyle = tempSection.renderingstyle
            For j = 0 To tempSection.Sectionvertices.Count - 1
                Sectionvertices(jk) = tempSection.Sectionvertices(j)
                Wirevertices(jk) = tempSection.Wirevertices(j)
                jk = jk + 1
                Sectioncolors(jl) = tempSection.Sectioncolors(j)
                jl = jl + 1
            Next
            For j = 0 To tempSection.Sectionindices.Count - 1
                Sectionindices(jj) = tempSection.Sectionindices(j)
                jj = jj + 1
            Next
            For j = 0 To tempSection.Wireindices.Count - 1
                Wireindices(jw) = tempSection.Wireindices(j)
                jw = jw + 1
            Next
            ' Because counti is 2, this loop runs once, and the test i = counti - 1 inside it is
            ' always true.
            For i = 1 To counti - 1

                ' The bottom section sits L below the top, and its vertices start at index 96 / 3
                ' = 32, right after the top section's.
                tempSection = DrawSection3DPipe(
                    D, D - 2 * th, color, xc, yc, zc - L, numvertices / 3 + numvertices / 3 * (i - 1), True, 0, 0, 0, wireoffset, facetnr)
                For j = 0 To tempSection.Sectionvertices.Count - 1
                    Sectionvertices(jk) = tempSection.Sectionvertices(j)
                    Wirevertices(jk) = tempSection.Wirevertices(j)
                    jk = jk + 1
                    Sectioncolors(jl) = tempSection.Sectioncolors(j)
                    jl = jl + 1
                Next
                For j = 0 To tempSection.Sectionindices.Count - 1
                    Sectionindices(jj) = tempSection.Sectionindices(j)
                    jj = jj + 1
                Next
                For j = 0 To tempSection.SideIndices.Count - 1
                    Sectionindices(jj) = tempSection.SideIndices(j)
                    jj = jj + 1
                Next
                If i = counti - 1 Then
                    For j = 0 To tempSection.Wireindices.Count - 1
                        Wireindices(jw) = tempSection.Wireindices(j)
                        jw = jw + 1
                    Next
                End If
                For j = 0 To tempSection.WireSideIndices.Count - 1
                    Wireindices(jw) = tempSection.WireSideIndices(j)
                    jw = jw + 1
                Next

            Next
            ' The filled buffers replace the storage object's arrays before both draw calls.
            myStorage.vertices = Sectionvertices
            myStorage.Wirevertices = Wirevertices
            myStorage.colors = Sectioncolors
            myStorage.indices = Sectionindices
            myStorage.Wirecolors = Wirecolors
            myStorage.Wireindices = Wireindices
            myStorage.drawWire()
            myStorage.drawGraphics()
        End Sub

    End Class
End Module
