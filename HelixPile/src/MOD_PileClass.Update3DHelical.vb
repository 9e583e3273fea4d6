' Builds the 3D display geometry of one pile and appends each part to graphicObjects. Helical
' anchors are looked up in HelicalAnchors by the pile's index and drawn as separate parts: a shaft
' chosen by section type, optional shaft grout, an optional external pipe or concrete casing, and
' one ring per helical plate. The deformed variant repeats this through the deformed drawing
' helpers, passing a load stage and a scale. Non-helical piles become one mesh per length segment,
' made by drawing the segment's section at its two end depths and joining them with side faces.
Imports OpenTK
Imports OpenTK.Graphics.OpenGL


Partial Module MOD_PileClass
    Partial Public Class Pile


#Region "graphic Objects"

#Region "3D PARTS"

        ''' <summary>
        ''' The last two length arguments of each draw call give where that part starts and ends
        ''' along the pile, and Lfree() + Lfix() is used as the full shaft length.
        ''' </summary>
        Sub update3Dhelical(xc, yc, zc, wireOffset)
            Dim indx = MyPile.Index
            Dim pl = HelicalAnchors(indx)
            ' The parameters are passed by value, so adding the pile's elevation here shifts only
            ' this drawing and leaves the caller's variable unchanged.
            zc = zc + MyPile.Z
            ' Type 0 is a tube with diameter Dp and wall Tp, and type 2 uses the rectangular
            ' helper with the same sizes. Type 1 also uses the rectangular helper, but with a wall
            ' of Dp/2.02, just under half the width, so the section looks almost solid. Any other
            ' value draws no shaft, but grout, casings and plates are still added.
            Select Case pl.SectionType
                Case 0 'pipe
                    graphicObjects.Add(FunDrawPipe(pl.Dp * GeneralInfo.ConvDX, pl.Tp * GeneralInfo.ConvDX, Color.Gray, xc, yc, zc, 0, Lfree() + Lfix(), wireOffset))
                Case 2 'rectangular 
                    graphicObjects.Add(FunDrawRec(pl.Dp * GeneralInfo.ConvDX, pl.Tp * GeneralInfo.ConvDX, Color.Gray, xc, yc, zc, 0, Lfree() + Lfix(), wireOffset))
                Case 1 'circular 
                    graphicObjects.Add(FunDrawRec(pl.Dp * GeneralInfo.ConvDX, pl.Dp * GeneralInfo.ConvDX / 2.02, Color.Gray, xc, yc, zc, 0, Lfree() + Lfix(), wireOffset))
            End Select
            If MyPile.ShaftIsGrouted Then
                Dim inz = Lfree()
                ' The grout runs from Lfree() to the shaft end minus ShaftGrout_Offset. For
                ' example, Lfree 2, Lfix 8 and offset 0.5 cover 2 to 9.5. Its wall of
                ' diameter/2.02 fills it almost to the axis.
                Dim fim = Lfree() + Lfix() - MyPile.ShaftGrout_Offset
                graphicObjects.Add(
                    FunDrawPipe(MyPile.ShaftGroutDiameter * GeneralInfo.ConvDX, MyPile.ShaftGroutDiameter / 2.02 * GeneralInfo.ConvDX, Color.LightGray, xc, yc, zc, inz, fim, wireOffset))
            End If
            ' The external pipe and the concrete casing both run from 0 to the pile's Lexternal.
            If pl.HasExternalPipe Then
                Dim MyExternalPipeL = MyPile.Lexternal
                graphicObjects.Add(FunDrawPipe(pl.ExternalPipe.Dp * GeneralInfo.ConvDX, pl.ExternalPipe.Tp * GeneralInfo.ConvDX, Color.DarkGray, xc, yc, zc, 0, MyExternalPipeL, wireOffset))
            End If
            If pl.HasExternalRC Then
                Dim MyExternalRCL = MyPile.Lexternal
                ' A wall of half of H reaches the axis, so the casing is drawn solid.
                graphicObjects.Add(FunDrawPipe(pl.RC.H * GeneralInfo.ConvDX, pl.RC.H * 0.5 * GeneralInfo.ConvDX, Color.LightGray, xc, yc, zc, 0, MyExternalRCL, wireOffset))
            End If
            'draw helical plates
            For i = 0 To pl.MyPlates.Count - 1
                ' tb is how far the plate reaches past the shaft. Used as the wall thickness, it
                ' makes the ring span from the shaft surface to the plate edge. For example, Dh
                ' 0.3 and Dp 0.1 give 0.1.
                Dim tb = ((pl.MyPlates(i).Dh - pl.Dp) / 2)
                ' locz has no initializer, so VB keeps its value from one loop pass to the next.
                ' The first plate sits InitialOffset back from the shaft end, and each later plate
                ' adds its own spacing S to that total.
                Dim locz As Double
                If i = 0 Then
                    locz = pl.InitialOffset
                Else
                    locz = locz + pl.MyPlates(i).S
                End If
                ' Each plate takes up Th along the axis, starting locz short of the shaft end. For
                ' example, a shaft end at 10, InitialOffset 0.5 and a second S of 1 put plates at
                ' 9.5 and 8.5.
                graphicObjects.Add(FunDrawPipe(pl.MyPlates(i).Dh * GeneralInfo.ConvDX, tb * GeneralInfo.ConvDX, Color.DarkGray, xc, yc, zc, Lfree() + Lfix() - locz, Lfree() + Lfix() - locz + pl.MyPlates(i).Th * GeneralInfo.ConvDX, wireOffset))
            Next
        End Sub

        Sub update3DhelicalDeformed(xc, yc, zc, scale, istg)
            ' The deformed view always draws with a wire offset of zero.
            Dim wIOffset = 0.0#
            Dim indx = MyPile.Index
            Dim pl = HelicalAnchors(indx)
            zc = zc + MyPile.Z
            ' The choice of shaft shape follows update3Dhelical, with the stage istg and the scale
            ' passed through to each deformed helper.
            If pl.SectionType = 0 Then
                graphicObjects.Add(FunDrawPipeDeformed(istg, scale, pl.Dp * GeneralInfo.ConvDX, pl.Tp * GeneralInfo.ConvDX, Color.Gray, xc, yc, zc, 0, Lfree() + Lfix(), wIOffset))
            ElseIf pl.SectionType = 2 Then
                graphicObjects.Add(FunDrawRecDeformed(istg, scale, pl.Dp * GeneralInfo.ConvDX, pl.Tp * GeneralInfo.ConvDX, Color.Gray, xc, yc, zc, 0, Lfree() + Lfix(), wIOffset))
            ElseIf pl.SectionType = 1 Then
                graphicObjects.Add(FunDrawRecDeformed(istg, scale, pl.Dp * GeneralInfo.ConvDX, pl.Dp * GeneralInfo.ConvDX / 2.02, Color.Gray, xc, yc, zc, 0, Lfree() + Lfix(), wIOffset))
            End If
            If MyPile.ShaftIsGrouted Then
                Dim inz = Lfree()
                Dim fim = Lfree() + Lfix() - MyPile.ShaftGrout_Offset
                graphicObjects.Add(
                    FunDrawPipeDeformed(istg, scale, MyPile.ShaftGroutDiameter * GeneralInfo.ConvDX, MyPile.ShaftGroutDiameter / 2.02 * GeneralInfo.ConvDX, Color.LightGray, xc, yc, zc, inz, fim, wIOffset))
            End If
            If pl.HasExternalPipe Then
                Dim MyExternalPipeL = MyPile.Lexternal
                graphicObjects.Add(FunDrawPipeDeformed(istg, scale, pl.ExternalPipe.Dp * GeneralInfo.ConvDX, pl.ExternalPipe.Tp * GeneralInfo.ConvDX, Color.DarkGray, xc, yc, zc, 0, MyExternalPipeL, wIOffset))
            End If
            If pl.HasExternalRC Then
                Dim MyExternalRCL = MyPile.Lexternal
                graphicObjects.Add(FunDrawPipeDeformed(istg, scale, pl.RC.H * GeneralInfo.ConvDX, pl.RC.H * 0.5 * GeneralInfo.ConvDX, Color.LightGray, xc, yc, zc, 0, MyExternalRCL, wIOffset))
            End If
            'draw helical plates
            For i = 0 To pl.MyPlates.Count - 1
                Dim tb = ((pl.MyPlates(i).Dh - pl.Dp) / 2)
                Dim locz As Double
                If i = 0 Then
                    locz = pl.InitialOffset
                Else
                    locz = locz + pl.MyPlates(i).S
                End If
                ' Plates are drawn with FunDrawPipe, which takes no stage or scale, using the same
                ' spacing sums as the undeformed view.
                graphicObjects.Add(FunDrawPipe(pl.MyPlates(i).Dh * GeneralInfo.ConvDX, tb * GeneralInfo.ConvDX, Color.DarkGray, xc, yc, zc, Lfree() + Lfix() - locz, Lfree() + Lfix() - locz + pl.MyPlates(i).Th * GeneralInfo.ConvDX, wIOffset))
            Next
        End Sub


        Sub update3dNonhelical(xc, yc, zc, wireOffset)
            zc = zc + MyPile.Z
            ' Each length segment gets its own mesh, and its section is looked up in
            ' NonHelicalSections by the segment's NonHelicalIndex.
            For i = 0 To MyPile.Li.Count - 1
                Dim mygraphicObject As New GraphicsObjectInt
                ' The two stations are the segment's start depth Li and end depth Lf.
                Dim NumSections = 2
                Dim sect = NonHelicalSections(MyPile.Li(i).NonHelicalIndex)
                ' The vertex and index counts must be current before they are used to size the
                ' buffers below.
                sect.adjustNumVertexes()
                Dim vertices(NumSections * sect.numVertex - 1) As Single
                Dim vertices_wire(NumSections * sect.numVertex - 1) As Single
                Dim colors(NumSections * sect.numVertex - 1) As Single
                ' The index buffer holds one cap per station plus one side band between each pair
                ' of stations. The wire buffer is sized the same way.
                Dim indices(NumSections * sect.numIndices + (NumSections - 1) * sect.numSideNdices - 1) As Integer
                Dim Wirecolors(NumSections * sect.numVertex - 1) As Single
                Dim WireIndices(NumSections * sect.numWireIndices + (NumSections - 1) * sect.numWireSideIndices - 1) As Integer
                Dim vertex_count As Integer = 0
                Dim color_count As Integer = 0
                Dim ind_count As Integer = 0
                Dim wire_ind_count As Integer = 0

                Dim xg As Double, yg As Double, zg As Double
                xg = xc
                yg = yc
                ' The station point starts straight below zc. An Angle of 90 means vertical, so no
                ' rotation is done. Otherwise it tilts by 90 - Angle degrees, turned into radians;
                ' for example, Angle 80 gives about 0.1745 rad. Plan rotation is applied only when
                ' the pile is tilted.
                zg = zc - MyPile.Li(i).Li
                If MyPile.Angle <> 90 Then
                    rotatePoint(xg, yg, zg, xc, yc, zc, , -(MyPile.Angle - 90) / 360 * 2 * Math.PI)
                End If
                If (MyPile.AnglePlan <> 0) And (MyPile.Angle <> 90) Then
                    rotatePoint(xg, yg, zg, xc, yc, zc, , , MyPile.AnglePlan / 360 * 2 * Math.PI)
                End If
                ' The first station uses an index offset of 0 and a False flag, and the mesh's
                ' rendering style is taken from it.
                Dim SecSurf As SectionGraphicsStorage = sect.DrawSection3D(xg, yg, zg, 0, False, 0, 0, 0, wireOffset)
                mygraphicObject.renderingStyle = SecSurf.renderingstyle
                'add section vertexes
                For j = 0 To SecSurf.Sectionvertices.Count - 1
                    vertices(vertex_count) = SecSurf.Sectionvertices(j)
                    vertices_wire(vertex_count) = SecSurf.Wirevertices(j)
                    vertex_count = vertex_count + 1
                    colors(color_count) = SecSurf.Sectioncolors(j)
                    color_count = color_count + 1
                Next
                'add section indexes
                For j = 0 To SecSurf.Sectionindices.Count - 1
                    indices(ind_count) = SecSurf.Sectionindices(j)
                    ind_count = ind_count + 1
                Next
                'add wire indexes
                For j = 0 To SecSurf.Wireindices.Count - 1
                    WireIndices(wire_ind_count) = SecSurf.Wireindices(j)
                    wire_ind_count = wire_ind_count + 1
                Next
                'replicate the section
                For j = 1 To NumSections - 1
                    xg = xc
                    yg = yc
                    zg = zc - MyPile.Li(i).Lf
                    If MyPile.Angle <> 90 Then
                        rotatePoint(xg, yg, zg, xc, yc, zc, , -(MyPile.Angle - 90) / 360 * 2 * Math.PI)
                    End If
                    If (MyPile.AnglePlan <> 0) And (MyPile.Angle <> 90) Then
                        rotatePoint(xg, yg, zg, xc, yc, zc, , , MyPile.AnglePlan / 360 * 2 * Math.PI)
                    End If

                    ' The index offset is the number of vertices already stored, because numVertex
                    ' counts floats at three per vertex. For example, with numVertex 36, the
                    ' indices for j = 1 start at 12.
                    SecSurf = sect.DrawSection3D(xg, yg, zg, sect.numVertex / 3 + (sect.numVertex / 3) * (j - 1), True, 0, 0, 0, wireOffset)
                    For k = 0 To SecSurf.Sectionvertices.Count - 1
                        vertices(vertex_count) = SecSurf.Sectionvertices(k)
                        vertices_wire(vertex_count) = SecSurf.Wirevertices(k)
                        vertex_count = vertex_count + 1
                        colors(color_count) = SecSurf.Sectioncolors(k)
                        color_count = color_count + 1
                    Next
                    'add section indexes
                    For k = 0 To SecSurf.Sectionindices.Count - 1
                        indices(ind_count) = SecSurf.Sectionindices(k)
                        ind_count = ind_count + 1
                    Next
                    ' The side faces that join this station to the one before are added after its
                    ' cap indices.
                    For k = 0 To SecSurf.SideIndices.Count - 1
                        indices(ind_count) = SecSurf.SideIndices(k)
                        ind_count = ind_count + 1
                    Next
                    'wire indexes
                    If j = NumSections - 1 Then
                        For k = 0 To SecSurf.Wireindices.Count - 1
                            WireIndices(wire_ind_count) = SecSurf.Wireindices(k)
                            wire_ind_count = wire_ind_count + 1
                        Next
                    End If
                    For k = 0 To SecSurf.WireSideIndices.Count - 1
                        WireIndices(wire_ind_count) = SecSurf.WireSideIndices(k)
                        wire_ind_count = wire_ind_count + 1
                    Next
                Next
                mygraphicObject.vertices = vertices
                mygraphicObject.Wirevertices = vertices_wire
                mygraphicObject.colors = colors
                mygraphicObject.indices = indices
                mygraphicObject.Wirecolors = Wirecolors
                mygraphicObject.Wireindices = WireIndices
                ' One object is added per segment, so a pile with n segments adds n objects.
                graphicObjects.Add(mygraphicObject)
            Next
        End Sub

#End Region

#End Region

    End Class
End Module
