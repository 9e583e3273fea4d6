' Draws each non-helical segment of the pile in 3D as a solid prism and a wireframe. For each
' entry of MyPile.Li, the section shape from MOD_3D_Project.NonHelicalSections is placed at the
' segment's top depth Li and bottom depth Lf below the head point (xc, yc, zc). Both positions are
' tilted and turned in plan about that head. DrawSection3D returns vertex, color and index lists,
' which are copied into flat arrays. Each segment becomes its own GraphicsObjectInt, drawn filled
' and then as wire before the next segment starts.
Imports DeepEx
Partial Module MOD_PileClass
    Partial Public Class Pile


        Sub draw3DNH(ByVal xc, yc, zc, wireOffset)
            For i = 0 To MyPile.Li.Count - 1
                Dim GraphicsObjectPile As New GraphicsObjectInt
                Dim sides As Integer = 2

                Dim [ME] = MOD_3D_Project.NonHelicalSections(MyPile.Li(i).NonHelicalIndex)
                ' Called before the buffers below are sized, because their lengths come from this
                ' section's numVertex and index counts.
                [ME].adjustNumVertexes()

                ' numVertex counts floats, three per point, so each array holds a top and a bottom
                ' copy of the section; side indices are counted once, for the single gap between
                ' the two sections.
                Dim vertices(sides * [ME].numVertex - 1) As Single
                Dim Wirevertices(sides * [ME].numVertex - 1) As Single
                Dim colors(sides * [ME].numVertex - 1) As Single
                Dim indices(sides * [ME].numIndices + (sides - 1) * [ME].numSideNdices - 1) As Integer
                Dim Wirecolors(sides * [ME].numVertex - 1) As Single
                Dim Wireindices(sides * [ME].numWireIndices + (sides - 1) * [ME].numWireSideIndices - 1) As Integer
                ' Running write positions into the flat arrays; they carry over from the top
                ' section so the bottom one is appended after it.
                Dim ii1 = 0
                Dim ii2 = 0
                Dim ii3 = 0
                Dim ii4 = 0

                Dim Pil_x As Double = xc
                Dim Pil_y As Double = yc
                Dim Pil_z As Double = zc - MyPile.Li(i).Li
                Dim s As SectionGraphicsStorage
                ' Angle 90 means vertical and skips this. Otherwise the point turns about the y
                ' axis through the head by 90 minus Angle degrees; for example, Angle 80 gives
                ' +10°, about 0.1745 rad.
                If MyPile.Angle <> 90.0 Then
                    rotatePoint(Pil_x, Pil_y, Pil_z, xc, yc, zc, 0, -(MyPile.Angle - 90.0) / 360 * 2 * Math.PI, 0)
                End If
                ' The plan rotation about z is applied only when the pile is tilted.
                If MyPile.AnglePlan <> 0.0 And MyPile.Angle <> 90.0 Then
                    rotatePoint(Pil_x, Pil_y, Pil_z, xc, yc, zc, 0, 0, MyPile.AnglePlan / 360 * 2 * Math.PI)
                End If

                s = [ME].DrawSection3D(Pil_x, Pil_y, Pil_z, 0, False, 0, 0, 0, wireOffset)

                GraphicsObjectPile.renderingStyle = s.renderingstyle
                For j = 0 To s.Sectionvertices.Count - 1
                    vertices(ii1) = s.Sectionvertices(j)
                    Wirevertices(ii1) = s.Wirevertices(j)
                    ii1 += 1
                    colors(ii2) = s.Sectioncolors(j)
                    ii2 += 1
                Next
                For j = 0 To s.Sectionindices.Count - 1
                    indices(ii3) = s.Sectionindices(j)
                    ii3 += 1
                Next
                For j = 0 To s.Wireindices.Count - 1
                    Wireindices(ii4) = s.Wireindices(j)
                    ii4 += 1
                Next
                ' With sides = 2 this runs once, for the bottom section at depth Lf.
                For j = 1 To sides - 1
                    Pil_x = xc
                    Pil_y = yc
                    Pil_z = zc - MyPile.Li(i).Lf
                    If MyPile.Angle <> 90.0 Then
                        rotatePoint(Pil_x, Pil_y, Pil_z, xc, yc, zc, 0, -(MyPile.Angle - 90.0) / 360 * 2 * Math.PI, 0)
                    End If
                    If MyPile.AnglePlan <> 0.0 And MyPile.Angle <> 90.0 Then
                        rotatePoint(Pil_x, Pil_y, Pil_z, xc, yc, zc, 0, 0, MyPile.AnglePlan / 360 * 2 * Math.PI)
                    End If

                    ' numVertex/3 is the point count of the sections already written; for example,
                    ' 30 floats gives 10, so the bottom section's indices start past the top
                    ' section's points. True requests side indices that join this section to the
                    ' previous one.
                    s = [ME].DrawSection3D(Pil_x, Pil_y, Pil_z, [ME].numVertex / 3 + [ME].numVertex / 3 * (j - 1), True, 0, 0, 0, wireOffset)

                    For jj = 0 To s.Sectionvertices.Count - 1
                        vertices(ii1) = s.Sectionvertices(jj)
                        Wirevertices(ii1) = s.Wirevertices(jj)
                        ii1 += 1
                        colors(ii2) = s.Sectioncolors(jj)
                        ii2 += 1
                    Next
                    For jj = 0 To s.Sectionindices.Count - 1
                        indices(ii3) = s.Sectionindices(jj)
                        ii3 += 1
                    Next
                    For jj = 0 To s.SideIndices.Count - 1
                        indices(ii3) = s.SideIndices(jj)
                        ii3 += 1
                    Next

                    ' The outline indices are added only for the last section, so the wire shows
                    ' the top and bottom outlines plus the side edges.
                    If j = sides - 1 Then
                        For jj = 0 To s.Wireindices.Count - 1
                            Wireindices(ii4) = s.Wireindices(jj)
                            ii4 += 1
                        Next
                    End If

                    For jj = 0 To s.WireSideIndices.Count - 1
                        Wireindices(ii4) = s.WireSideIndices(jj)
                        ii4 += 1
                    Next
                Next

                GraphicsObjectPile.vertices = vertices
                GraphicsObjectPile.Wirevertices = Wirevertices
                GraphicsObjectPile.colors = colors
                GraphicsObjectPile.indices = indices
                GraphicsObjectPile.Wirecolors = Wirecolors
                GraphicsObjectPile.Wireindices = Wireindices

                GraphicsObjectPile.drawGraphics()
                GraphicsObjectPile.drawWire()
            Next
        End Sub

    End Class
End Module
