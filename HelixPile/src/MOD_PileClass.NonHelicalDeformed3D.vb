' Builds and draws the 3D pile graphics. For a non-helical pile, update3dnonhelicaldeformed turns
' each segment's stress points for one stage into a chain of displaced and rotated cross-sections,
' merges them into one mesh, and appends it to graphicObjects. drawGraphics3D later draws every
' stored object. draw3dDeformed and draw3D choose between helical and non-helical drawing.
' draw3Dhelical builds an anchor out of pipe shapes for the shaft, grout, outer pipe, casing and
' plates.
Imports netDxf.Tables
Imports netDxf.Entities

Imports GeometryLib


Partial Module MOD_PileClass

    Partial Public Class Pile



        ''' <summary>
        ''' Builds one GraphicsObjectInt per pile segment that has stress points, for stage istg.
        ''' Each stress point is moved by its displacement times scale, and a section ring is drawn
        ''' there with its rotations times scale.
        ''' </summary>
        Public Sub update3dnonhelicaldeformed(ByVal xc, ByVal yc, ByVal zc, ByVal scale, ByVal istg)

            Dim indexWire As Integer = 0
            For j As Integer = 0 To MyPile.Li.Count - 1


                'find result index
                Dim res3d As New List(Of Integer)
                ' A point belongs to segment j when its straight-line distance from (xc,yc,zc)
                ' falls within the segment's [Li, Lf] range. The test is inclusive, so a point
                ' exactly on a boundary between two segments is added to both.
                For i As Integer = 0 To MyRes.StressPoints(istg).X3D.Count - 1

                    Dim Arm As Double = Math.Sqrt((MyRes.StressPoints(istg).X3D(i) - xc) ^ 2 + (MyRes.StressPoints(istg).Y3D(i) - yc) ^ 2 + (MyRes.StressPoints(istg).Z3D(i) - zc) ^ 2)


                    ' Rounding to 7 decimals absorbs tiny float errors. For example, with Lf =
                    ' 2.5, an Arm of 2.50000000001 still counts as inside.
                    If Math.Round(Arm, 7) >= Math.Round(MyPile.Li(j).Li, 7) And Math.Round(Arm, 7) <= Math.Round(MyPile.Li(j).Lf, 7) Then
                        res3d.Add(i)
                    End If
                Next

                Dim section As New GraphicsObjectInt



                Dim numpoints As Integer = res3d.Count
                ' A segment with no points gets no graphic object. This also keeps the array sizes
                ' below from being negative.
                If numpoints = 0 Then Continue For

                Dim MySection = NonHelicalSections(MyPile.Li(j).NonHelicalIndex)
                ' The vertex and index counts used for sizing must be adjusted before they are
                ' read.
                MySection.adjustNumVertexes()

                Dim vertex(numpoints * MySection.numVertex - 1) As Single
                Dim Wirevertex(numpoints * MySection.numVertex - 1) As Single
                Dim color(numpoints * MySection.numVertex - 1) As Single
                ' Each point contributes one set of section indices. Each consecutive pair of
                ' points also contributes one set of side indices. For 4 points, that is
                ' 4*numIndices + 3*numSideNdices.
                Dim index(numpoints * MySection.numIndices + (numpoints - 1) * MySection.numSideNdices - 1) As Integer
                Dim Wirecolor(numpoints * MySection.numVertex - 1) As Single
                ' The wire outline is copied only at the first and last ring, plus wire sides for
                ' each later ring. If there are more than two points, trailing entries keep their
                ' default of zero.
                Dim Wireindex(numpoints * MySection.numWireIndices + (numpoints - 1) * MySection.numWireSideIndices - 1) As Integer

                Dim indexvertex As Integer = 0
                Dim indexcolor As Integer = 0
                Dim indexindex As Integer = 0
                Dim indexwireindex As Integer = 0


                Dim newx As Double
                Dim newY As Double
                Dim newZ As Double

                Dim X2check As Double
                Dim Y2check As Double
                Dim Z2check As Double

                ' A segment with no stress point inside was skipped above, so res3d(0) exists.
                X2check = MyRes.StressPoints(istg).PYpileRES3D(res3d(0)).DX
                Y2check = MyRes.StressPoints(istg).PYpileRES3D(res3d(0)).DY
                Z2check = MyRes.StressPoints(istg).PYpileRES3D(res3d(0)).DZ

                ' Displacements are rotated into the pile's tilt before they are added. The angle
                ' converts degrees to radians: a pile angle of 60 gives (60-90)/360*2π ≈ -0.524
                ' rad about the second axis.
                If Angle() <> 90 Then
                    GraphicsSubroutines.rotatePoint(X2check, Y2check, Z2check, 0, 0, 0, 0, (MyPile.Angle - 90) / 360 * 2 * Math.PI, 0)

                End If


                'first point
                newx = MyRes.StressPoints(istg).X3D(res3d(0)) + scale * X2check
                newY = MyRes.StressPoints(istg).Y3D(res3d(0)) + scale * Y2check
                newZ = MyRes.StressPoints(istg).Z3D(res3d(0)) + scale * Z2check

                Dim myRX As Double = scale * MyRes.StressPoints(istg).PYpileRES3D(res3d(0)).RX
                Dim myRY As Double = scale * MyRes.StressPoints(istg).PYpileRES3D(res3d(0)).RY
                Dim myRZ As Double = scale * MyRes.StressPoints(istg).PYpileRES3D(res3d(0)).RZ

                ' The first ring is drawn with a base of 0 and False, so it has no sides linking
                ' back to an earlier ring.
                Dim newObj As SectionGraphicsStorage = MySection.DrawSection3D(newx, newY, newZ, 0, False, myRX, myRY, myRZ, indexWire)

                section.renderingStyle = newObj.renderingstyle
                For i As Integer = 0 To newObj.Sectionvertices.Count - 1

                    vertex(indexvertex) = newObj.Sectionvertices(i)
                    Wirevertex(indexvertex) = newObj.Wirevertices(i)

                    indexvertex += 1

                    color(indexcolor) = newObj.Sectioncolors(i)
                    indexcolor += 1


                Next


                For i As Integer = 0 To newObj.Sectionindices.Count - 1

                    index(indexindex) = newObj.Sectionindices(i)
                    indexindex += 1

                Next


                For i As Integer = 0 To newObj.Wireindices.Count - 1

                    Wireindex(indexwireindex) = newObj.Wireindices(i)

                    indexwireindex += 1

                Next


                ' Each later ring repeats the first point's steps. It also adds side faces that
                ' join it to the ring before.
                For i As Integer = 1 To numpoints - 1
                    X2check = MyRes.StressPoints(istg).PYpileRES3D(res3d(i)).DX
                    Y2check = MyRes.StressPoints(istg).PYpileRES3D(res3d(i)).DY
                    Z2check = MyRes.StressPoints(istg).PYpileRES3D(res3d(i)).DZ

                    If Angle() <> 90 Then

                        GraphicsSubroutines.rotatePoint(X2check, Y2check, Z2check, 0, 0, 0, 0, (MyPile.Angle - 90) / 360 * 2 * Math.PI, 0)
                    End If


                    newx = MyRes.StressPoints(istg).X3D(res3d(i)) + scale * X2check
                    newY = MyRes.StressPoints(istg).Y3D(res3d(i)) + scale * Y2check
                    newZ = MyRes.StressPoints(istg).Z3D(res3d(i)) + scale * Z2check

                    myRX = scale * MyRes.StressPoints(istg).PYpileRES3D(res3d(i)).RX
                    myRY = scale * MyRes.StressPoints(istg).PYpileRES3D(res3d(i)).RY
                    myRZ = scale * MyRes.StressPoints(istg).PYpileRES3D(res3d(i)).RZ



                    ' The base index works out to i*(numVertex/3). For example, with numVertex =
                    ' 36, rings 1 and 2 get 12 and 24. This places each ring's indices after those
                    ' of the rings already stored.
                    newObj = MySection.DrawSection3D(newx, newY, newZ, MySection.numVertex / 3 + (MySection.numVertex / 3) * (i - 1), True, myRX, myRY, myRZ, indexWire)



                    For k As Integer = 0 To newObj.Sectionvertices.Count - 1
                        vertex(indexvertex) = newObj.Sectionvertices(k)
                        Wirevertex(indexvertex) = newObj.Wirevertices(k)
                        indexvertex += 1

                        color(indexcolor) = newObj.Sectioncolors(k)
                        indexcolor += 1
                    Next


                    For k As Integer = 0 To newObj.Sectionindices.Count - 1

                        index(indexindex) = newObj.Sectionindices(k)
                        indexindex += 1

                    Next

                    ' Side indices go into the same index array, right after this ring's section
                    ' indices.
                    For k As Integer = 0 To newObj.SideIndices.Count - 1

                        index(indexindex) = newObj.SideIndices(k)
                        indexindex += 1

                    Next


                    ' The wire section outline is closed only on the last ring. Middle rings add
                    ' just their wire side links.
                    If i = numpoints - 1 Then

                        For k As Integer = 0 To newObj.Wireindices.Count - 1

                            Wireindex(indexwireindex) = newObj.Wireindices(k)

                            indexwireindex += 1

                        Next

                    End If
                    For k As Integer = 0 To newObj.WireSideIndices.Count - 1
                        Wireindex(indexwireindex) = newObj.WireSideIndices(k)

                        indexwireindex += 1

                    Next k


                Next

                section.vertices = vertex


                section.Wirevertices = Wirevertex
                section.colors = color
                section.indices = index
                section.Wirecolors = Wirecolor
                section.Wireindices = Wireindex

                ' The object is only appended here. Repeated calls keep adding objects to
                ' graphicObjects.
                graphicObjects.Add(section)


            Next

        End Sub
        Friend Sub renderText(ByVal glcontrol1, ByVal camera, ByVal target, ByVal x, ByVal y, ByVal z, ByVal scaleL, ByVal mydrawmyresults, ByVal mysummary)

        End Sub
        Friend Sub updateText(ByVal glcontrol1, ByVal camera, ByVal target, ByVal x, ByVal y, ByVal z, ByVal scaleL, ByVal mydrawmyresults, ByVal mysummary)

        End Sub
        Public Sub drawGraphics3D()

            ' Each object draws its wireframe before its shaded geometry.
            For i As Integer = 0 To graphicObjects.Count - 1
                graphicObjects.Item(i).drawWire()
                graphicObjects.Item(i).drawGraphics()
            Next


        End Sub
        Public Sub draw3dDeformed(ByVal xc, ByVal yc, ByVal zc, ByVal scale, ByVal istg)
            ' A helical pile is drawn undeformed, with a zero wire offset. In that case scale and
            ' istg are not used.
            If IsHelical() Then
                draw3Dhelical(xc, yc, zc, 0)
            Else

                draw3dNHdeformed(xc, yc, zc, scale, istg)

            End If


        End Sub
        Public Sub draw3D(ByVal xc, ByVal yc, ByVal zc, ByVal wireOffset)
            ' Only non-helical piles are drawn here. For a helical pile, this call draws nothing.
            If IsHelical() = False Then
                draw3DNH(xc, yc, zc, wireOffset)
            End If
        End Sub

        Public Sub draw3DhelicalAlternate(ByVal xc, ByVal yc, ByVal zc, ByVal wireOffset)

        End Sub
        Public Sub draw3Dhelical(ByVal xc, ByVal yc, ByVal zc, ByVal wireOffset)

            ' The anchor is looked up by the pile's Index. Diameters and thicknesses are
            ' multiplied by ConvDX, but lengths and z positions are not.
            Dim MyAnchor As Helical_Anchor = HelicalAnchors(MyPile.Index)

            ' Section types 0, 1 and 2 all draw the same gray shaft of length Lfree+Lfix. Any
            ' other type draws no shaft.
            If MyAnchor.SectionType = 0 Or MyAnchor.SectionType = 2 Then
                drawPipe(MyAnchor.Dp * GeneralInfo.ConvDX, MyAnchor.Tp * GeneralInfo.ConvDX, Color.Gray, xc, yc, zc, Lfree() + Lfix(), wireOffset)
            ElseIf MyAnchor.SectionType = 1 Then
                drawPipe(MyAnchor.Dp * GeneralInfo.ConvDX, MyAnchor.Tp * GeneralInfo.ConvDX, Color.Gray, xc, yc, zc, Lfree() + Lfix(), wireOffset)
            End If

            If MyPile.ShaftIsGrouted Then
                Dim LS As Double = Lfree()
                ' The grout starts at depth Lfree and runs over Lfix minus ShaftGrout_Offset. For
                ' example, with Lfree 3, Lfix 10 and offset 1, it starts at zc-3 and is 9 long.
                ' The grout's thickness comes from the external pipe's Tp.
                Dim L As Double = Lfree() + Lfix() - MyPile.ShaftGrout_Offset
                drawPipe(MyPile.ShaftGroutDiameter * GeneralInfo.ConvDX, MyAnchor.ExternalPipe.Tp * GeneralInfo.ConvDX, Color.LightGray, xc, yc, zc - LS, L - LS, wireOffset)
            End If

            If MyAnchor.HasExternalPipe = True Then
                Dim L As Double = MyPile.Lexternal
                drawPipe(MyAnchor.ExternalPipe.Dp * GeneralInfo.ConvDX, MyAnchor.ExternalPipe.Tp * GeneralInfo.ConvDX, Color.DarkGray, xc, yc, zc, L, wireOffset)
            End If

            'anchor casing

            If MyAnchor.HasExternalRC = True Then
                Dim L As Double = MyPile.Lexternal
                ' The casing uses H as the diameter and half of H as the thickness. This makes the
                ' thickness equal to the radius.
                drawPipe(MyAnchor.RC.H * GeneralInfo.ConvDX, MyAnchor.RC.H * 0.5 * GeneralInfo.ConvDX, Color.LightGray, xc, yc, zc, L, wireOffset)
            End If

            'plates
            Dim wplate As Double
            Dim yplate As Double
            For i As Integer = 0 To MyAnchor.MyPlates.Count - 1

                ' The plate thickness passed to drawPipe is its radial width from the shaft
                ' surface to the plate rim.
                wplate = (MyAnchor.MyPlates(i).Dh - MyAnchor.Dp) / 2

                ' The first plate sits at InitialOffset, and its own S is ignored. Each later
                ' plate adds its S to the previous position.
                If i = 0 Then
                    yplate = MyAnchor.InitialOffset
                Else
                    yplate += MyAnchor.MyPlates(i).S
                End If

                ' Plate positions are measured up from the pile tip at zc-Lfree-Lfix. For example,
                ' with Lfree 3, Lfix 10, InitialOffset 0.5 and a second plate S of 1.5, the plates
                ' sit at zc-12.5 and zc-11.
                drawPipe(MyAnchor.MyPlates(i).Dh * GeneralInfo.ConvDX, wplate * GeneralInfo.ConvDX, Color.DarkGray, xc, yc, zc - Lfree() - Lfix() + yplate, MyAnchor.MyPlates(i).Th * GeneralInfo.ConvDX, wireOffset)

            Next

        End Sub

    End Class

End Module
