Partial Module MOD_PileClass

    Partial Public Class Pile

        ''' <summary>
        ''' Builds an undeformed pipe between distances Li and Lf from the pile head (xc, yc, zc),
        ''' with one section at each end, tilted by the pile inclination and plan angle. It returns
        ''' vertex, colour and index arrays for drawing.
        ''' </summary>
        Public Function FunDrawPipe(D, th, color, xc, yc, zc, Li, Lf, wireoffset)
            'Funzione che disegna il palo in 3D come pipe

            Dim storageobjInt As New GraphicsObjectInt 'oggetto grafico da restituire in Output

            'ACCURACY PARAMETERS
            Dim numberofsectionstoDraw As Integer = 2 'numero di sezioni da disegnare
            Dim accuracy As Double = 16 'numero di punte per ogni disco
            ' With accuracy 16, each section gives 16*2*3 = 96 floats, that is 32 xyz vertices.
            Dim nWireVerticesPipe As Integer = CInt(accuracy * 2 * 3)
            Dim nLateralsurfacevertices As Integer = CInt(accuracy * 4)
            Dim nLateralsurfaceindices As Integer = CInt(accuracy * 8)
            Dim nWirevertices As Integer = CInt(accuracy * 4)
            Dim nWireindices As Integer = CInt(accuracy * 2)



            Dim Sectionvertices(numberofsectionstoDraw * nWireVerticesPipe - 1) As Single
            Dim Wirevertices(numberofsectionstoDraw * nWireVerticesPipe - 1) As Single
            Dim Sectioncolors(numberofsectionstoDraw * nWireVerticesPipe - 1) As Single
            ' Each section adds one disc of indices and each pair of sections adds one side band
            ' between them. With two sections the surface array holds 2*64 + 1*128 = 256 entries
            ' and the wire array below holds 2*64 + 1*32 = 160.
            Dim Sectionindices(numberofsectionstoDraw * nLateralsurfacevertices + (numberofsectionstoDraw - 1) * nLateralsurfaceindices - 1) As Integer
            Dim wirecolors(numberofsectionstoDraw * nWireVerticesPipe - 1) As Single
            Dim wireindices(numberofsectionstoDraw * nWirevertices + (numberofsectionstoDraw - 1) * nWireindices - 1) As Integer

            Dim countervertices As Integer = 0 'contatore generico dei vertici
            Dim countercolors As Integer = 0 'contatore generico delle colore
            Dim counterindices As Integer = 0 'contatore generico degli indici
            Dim counterindicesWire As Integer = 0 'contatore generico degli indici


            Dim x1 As Double = xc
            Dim y1 As Double = yc
            ' The point starts as if the pile were vertical, Li straight below the head.
            Dim z1 As Double = zc - Li

            'traslo nella mia posizione corrente
            If MyPile.Angle <> 90 Then
                ' Angle is in degrees, with 90 meaning vertical. The tilt about y is 90 - Angle in
                ' radians, so Angle 60 gives 30 degrees = 0.524 rad.
                Call GraphicsSubroutines.rotatePoint(x1, y1, z1, xc, yc, zc, 0, -(MyPile.Angle - 90) / 360 * 2 * Math.PI, 0)
            End If

            ' Comparisons bind tighter than Not, so this reads (AnglePlan <> 0) And (Angle <> 90).
            ' The plan rotation is skipped for a vertical pile.
            If Not MyPile.AnglePlan = 0 And Not MyPile.Angle = 90 Then
                Call GraphicsSubroutines.rotatePoint(x1, y1, z1, xc, yc, zc, 0, 0, MyPile.AnglePlan / 360 * 2 * Math.PI)
            End If

            'Disegno il top
            Dim storageobj As SectionGraphicsStorage 'Instanzio l'oggetto grafico temporaneo
            ' Offset 0 and False make this the first section, with no base vertex shift and zero
            ' section rotations.
            storageobj = GraphicsSubroutines.DrawSection3DPipe(D, D - 2 * th, color, x1, y1, z1, 0, False, 0, 0, 0, wireoffset, accuracy)

            ' The rendering style comes from the first section only.
            storageobjInt.renderingStyle = storageobj.renderingstyle

            'aggiunggo le coordinate di vertice  
            For k = 0 To storageobj.Sectionvertices.Count - 1
                ' Vertices and wire vertices share one counter, so the two arrays stay aligned
                ' index by index.
                Sectionvertices(countervertices) = storageobj.Sectionvertices(k)
                Wirevertices(countervertices) = storageobj.Wirevertices(k)
                countervertices = countervertices + 1

                'aggiungo colori
                Sectioncolors(countercolors) = storageobj.Sectioncolors(k)
                countercolors = countercolors + 1
            Next

            'aggiungo gli indici DEL CERCHIO TOP
            For k = 0 To storageobj.Sectionindices.Count - 1
                Sectionindices(counterindices) = storageobj.Sectionindices(k)
                counterindices = counterindices + 1
            Next

            'Aggiungo gli indici della circonferenza filo
            For k = 0 To storageobj.Wireindices.Count - 1
                wireindices(counterindicesWire) = storageobj.Wireindices(k)
                counterindicesWire = counterindicesWire + 1
            Next

            'Disegno la sezioni

            For k = 1 To numberofsectionstoDraw - 1


                ' Each further section sits at Lf and gets the same two rotations as the top. The
                ' index offset passed below is 32*k, the first vertex number of section k.
                x1 = xc
                y1 = yc
                z1 = zc - Lf

                'traslo nella mia posizione corrente
                If MyPile.Angle <> 90 Then
                    Call GraphicsSubroutines.rotatePoint(x1, y1, z1, xc, yc, zc, 0, -(MyPile.Angle - 90) / 360 * 2 * Math.PI, 0)
                End If

                If Not MyPile.AnglePlan = 0 And Not MyPile.Angle = 90 Then
                    Call GraphicsSubroutines.rotatePoint(x1, y1, z1, xc, yc, zc, 0, 0, MyPile.AnglePlan / 360 * 2 * Math.PI)
                End If


                'traslo nella posizione nella quale devo appoggiare i pali
                'disegno il disco che rappresenta la sezione
                storageobj = GraphicsSubroutines.DrawSection3DPipe(D, D - 2 * th, color, x1, y1, z1, (nWireVerticesPipe / 3 + (nWireVerticesPipe / 3) * (k - 1)), True, 0, 0, 0, wireoffset, accuracy)


                'aggiunggo le coordinate di vertice   LE COORDINATE IN 3D
                For k2 = 0 To storageobj.Sectionvertices.Count - 1
                    Sectionvertices(countervertices) = storageobj.Sectionvertices(k2)
                    Wirevertices(countervertices) = storageobj.Wirevertices(k2)
                    countervertices = countervertices + 1

                    'aggiungo colori
                    Sectioncolors(countercolors) = storageobj.Sectioncolors(k2)
                    countercolors = countercolors + 1

                Next


                'aggiungo gli indici DEL CERCHIO TOP
                For k2 = 0 To storageobj.Sectionindices.Count - 1
                    Sectionindices(counterindices) = storageobj.Sectionindices(k2)
                    counterindices = counterindices + 1
                Next

                'aggiungo gli indici DELLA SUPERCIE LATERALE
                For k2 = 0 To storageobj.SideIndices.Count - 1
                    Sectionindices(counterindices) = storageobj.SideIndices(k2)
                    counterindices = counterindices + 1
                Next

                ' The wire ring is closed only for the top and the last section. Middle sections
                ' add only their side lines, which matches the size of the wire array.
                If k = numberofsectionstoDraw - 1 Then 'disegno l'ultima circonferenza del filo
                    'Aggiungo gli indici della circonferenza filo
                    For k2 = 0 To storageobj.Wireindices.Count - 1
                        wireindices(counterindicesWire) = storageobj.Wireindices(k2)
                        counterindicesWire = counterindicesWire + 1
                    Next
                End If

                'Aggiungo gli indici  LATERALI 
                For k2 = 0 To storageobj.WireSideIndices.Count - 1
                    wireindices(counterindicesWire) = storageobj.WireSideIndices(k2)
                    counterindicesWire = counterindicesWire + 1
                Next
            Next


            'Aggiunggo i dati alla struttura
            storageobjInt.vertices = Sectionvertices
            storageobjInt.Wirevertices = Wirevertices
            storageobjInt.colors = Sectioncolors
            storageobjInt.indices = Sectionindices
            storageobjInt.Wirecolors = wirecolors
            storageobjInt.Wireindices = wireindices

            Return storageobjInt
        End Function

        ''' <summary>
        ''' Same pipe, but built from the results of load stage istg. There is one section per
        ''' stress point lying between Li and Lf from the head, each moved by its displacement and
        ''' turned by its rotations, both multiplied by scale.
        ''' </summary>
        Public Function FunDrawPipeDeformed(istg, scale, D, th, color, xc, yc, zc, Li, Lf, wireoffset)


            Dim indexPyramid As New List(Of Integer)


            For i8 As Integer = 0 To MyRes.StressPoints(istg).X3D.Count - 1

                ' This is the straight-line distance from the head, not a distance measured along
                ' a deformed axis.
                Dim distance As Double = Math.Sqrt((MyRes.StressPoints(istg).X3D(i8) - xc) ^ 2 +
                                                   (MyRes.StressPoints(istg).Y3D(i8) - yc) ^ 2 +
                                                   (MyRes.StressPoints(istg).Z3D(i8) - zc) ^ 2)
                ' Rounding to 7 decimals keeps points lying exactly at Li or Lf despite
                ' floating-point error in the distance. Both ends are inclusive.
                If Math.Round(distance, 7) >= Math.Round(Li, 7) And Math.Round(distance, 7) <= Math.Round(Lf, 7) Then
                    ' Sections follow the order of StressPoints, so consecutive list entries
                    ' become consecutive sections joined by side surfaces.
                    indexPyramid.Add(i8)
                End If
            Next


            Dim storageobjInt As New GraphicsObjectInt 'oggetto grafico da restituire in Output

            'numero di dischi

            Dim numberofsectionstoDraw As Integer = indexPyramid.Count 'numero di sezioni da disegnare
            If numberofsectionstoDraw = 0 Then Return storageobjInt
            'ACCURACY PARAMETERS
            Dim accuracy As Double = 16 'numero di punte per ogni disco
            Dim nWireVerticesPipe As Integer = CInt(accuracy * 2 * 3)
            Dim nLateralsurfacevertices As Integer = CInt(accuracy * 4)
            Dim nLateralsurfaceindices As Integer = CInt(accuracy * 8)
            Dim nWirevertices As Integer = CInt(accuracy * 4)
            Dim nWireindices As Integer = CInt(accuracy * 2)

            '2 superiore e inferiore
            '4 dischi laterali superiori e inferiori

            Dim Sectionvertices(numberofsectionstoDraw * nWireVerticesPipe - 1) As Single
            Dim Wirevertices(numberofsectionstoDraw * nWireVerticesPipe - 1) As Single
            Dim Sectioncolors(numberofsectionstoDraw * nWireVerticesPipe - 1) As Single
            Dim Sectionindices(numberofsectionstoDraw * nLateralsurfacevertices + (numberofsectionstoDraw - 1) * nLateralsurfaceindices - 1) As Integer
            Dim wirecolors(numberofsectionstoDraw * nWireVerticesPipe - 1) As Single
            Dim wireindices(numberofsectionstoDraw * nWirevertices + (numberofsectionstoDraw - 1) * nWireindices - 1) As Integer

            Dim countervertices As Integer = 0 'contatore generico dei vertici
            Dim countercolors As Integer = 0 'contatore generico delle colore
            Dim counterindices As Integer = 0 'contatore generico degli indici
            Dim counterindicesWire As Integer = 0 'contatore generico degli indici


            '**************************************************************
            ' disegno il top
            '************************************************************
            Dim DX As Double = MyRes.StressPoints(istg).PYpileRES3D(indexPyramid(0)).Dx
            Dim DY As Double = MyRes.StressPoints(istg).PYpileRES3D(indexPyramid(0)).Dy
            Dim DZ As Double = MyRes.StressPoints(istg).PYpileRES3D(indexPyramid(0)).Dz
            ' The displacement vector is turned about the origin by Angle - 90, the opposite sense
            ' of the placement tilt in FunDrawPipe.
            If Angle() <> 90 Then
                Call GraphicsSubroutines.rotatePoint(DX, DY, DZ, 0, 0, 0, 0, (MyPile.Angle - 90) / 360 * 2 * Math.PI, 0)
            End If
            ' Drawn position = stress point position + scale * displacement. For example, X3D 1.0
            ' with DX 0.002 and scale 100 gives 1.2.
            Dim xtop As Double = MyRes.StressPoints(istg).X3D(indexPyramid(0)) + scale * DX
            Dim ytop As Double = MyRes.StressPoints(istg).Y3D(indexPyramid(0)) + scale * DY
            Dim ztop As Double = MyRes.StressPoints(istg).Z3D(indexPyramid(0)) + scale * DZ
            'traslo nella posizione nella quale devo appoggiare i pali

            Dim RX As Double = scale * MyRes.StressPoints(istg).PYpileRES3D(indexPyramid(0)).Rx
            Dim RY As Double = scale * MyRes.StressPoints(istg).PYpileRES3D(indexPyramid(0)).Ry
            Dim RZ As Double = scale * MyRes.StressPoints(istg).PYpileRES3D(indexPyramid(0)).Rz

            Dim storageobj As SectionGraphicsStorage 'Instanzio l'oggetto grafico temporaneo
            ' The section rotations are the stage rotations times scale, so they are exaggerated
            ' by the same factor as the displacements.
            storageobj = GraphicsSubroutines.DrawSection3DPipe(D, D - 2 * th, color, xtop, ytop, ztop, 0, False, RX, RY, RZ, wireoffset, accuracy)

            storageobjInt.renderingStyle = storageobj.renderingstyle

            'aggiunggo le coordinate di vertice  
            For k = 0 To storageobj.Sectionvertices.Count - 1
                Sectionvertices(countervertices) = storageobj.Sectionvertices(k)
                Wirevertices(countervertices) = storageobj.Wirevertices(k)
                countervertices = countervertices + 1

                'aggiungo colori
                Sectioncolors(countercolors) = storageobj.Sectioncolors(k)
                countercolors = countercolors + 1
            Next

            'aggiungo gli indici DEL CERCHIO TOP
            For k = 0 To storageobj.Sectionindices.Count - 1
                Sectionindices(counterindices) = storageobj.Sectionindices(k)
                counterindices = counterindices + 1
            Next

            'Aggiungo gli indici della circonferenza filo
            For k = 0 To storageobj.Wireindices.Count - 1
                wireindices(counterindicesWire) = storageobj.Wireindices(k)
                counterindicesWire = counterindicesWire + 1
            Next

            'Disegno la sezioni

            For k = 1 To numberofsectionstoDraw - 1

                ' Each remaining point gets the same displacement rotation and scaling as the top.
                DX = MyRes.StressPoints(istg).PYpileRES3D(indexPyramid(k)).Dx
                DY = MyRes.StressPoints(istg).PYpileRES3D(indexPyramid(k)).Dy
                DZ = MyRes.StressPoints(istg).PYpileRES3D(indexPyramid(k)).Dz
                If Angle() <> 90 Then
                    Call GraphicsSubroutines.rotatePoint(DX, DY, DZ, 0, 0, 0, 0, (MyPile.Angle - 90) / 360 * 2 * Math.PI, 0)
                End If
                Dim x1 As Double = MyRes.StressPoints(istg).X3D(indexPyramid(k)) + scale * DX
                Dim y1 As Double = MyRes.StressPoints(istg).Y3D(indexPyramid(k)) + scale * DY
                Dim z1 As Double = MyRes.StressPoints(istg).Z3D(indexPyramid(k)) + scale * DZ
                'traslo nella posizione nella quale devo appoggiare i pali


                Dim RX1 As Double = scale * MyRes.StressPoints(istg).PYpileRES3D(indexPyramid(k)).Rx
                Dim RY1 As Double = scale * MyRes.StressPoints(istg).PYpileRES3D(indexPyramid(k)).Ry
                Dim RZ1 As Double = scale * MyRes.StressPoints(istg).PYpileRES3D(indexPyramid(k)).Rz


                'traslo nella posizione nella quale devo appoggiare i pali
                'disegno il disco che rappresenta la sezione
                storageobj = GraphicsSubroutines.DrawSection3DPipe(D, D - 2 * th, color, x1, y1, z1, (nWireVerticesPipe / 3 + (nWireVerticesPipe / 3) * (k - 1)), True, RX1, RY1, RZ1, wireoffset, accuracy)


                'aggiunggo le coordinate di vertice   LE COORDINATE IN 3D
                For k2 = 0 To storageobj.Sectionvertices.Count - 1
                    Sectionvertices(countervertices) = storageobj.Sectionvertices(k2)
                    Wirevertices(countervertices) = storageobj.Wirevertices(k2)
                    countervertices = countervertices + 1

                    'aggiungo colori
                    Sectioncolors(countercolors) = storageobj.Sectioncolors(k2)
                    countercolors = countercolors + 1

                Next


                'aggiungo gli indici DEL CERCHIO TOP
                For k2 = 0 To storageobj.Sectionindices.Count - 1
                    Sectionindices(counterindices) = storageobj.Sectionindices(k2)
                    counterindices = counterindices + 1
                Next

                'aggiungo gli indici DELLA SUPERCIE LATERALE
                For k2 = 0 To storageobj.SideIndices.Count - 1
                    Sectionindices(counterindices) = storageobj.SideIndices(k2)
                    counterindices = counterindices + 1
                Next

                ' The wire ring is closed only for the last section, as in FunDrawPipe, to stay
                ' within the wire array size.
                If k = numberofsectionstoDraw - 1 Then 'disegno l'ultima circonferenza del filo
                    'Aggiungo gli indici della circonferenza filo
                    For k2 = 0 To storageobj.Wireindices.Count - 1
                        wireindices(counterindicesWire) = storageobj.Wireindices(k2)
                        counterindicesWire = counterindicesWire + 1
                    Next
                End If

                'Aggiungo gli indici  LATERALI 
                For k2 = 0 To storageobj.WireSideIndices.Count - 1
                    wireindices(counterindicesWire) = storageobj.WireSideIndices(k2)
                    counterindicesWire = counterindicesWire + 1
                Next
            Next


            'Aggiunggo i dati alla struttura
            storageobjInt.vertices = Sectionvertices
            storageobjInt.Wirevertices = Wirevertices
            storageobjInt.colors = Sectioncolors
            storageobjInt.indices = Sectionindices
            storageobjInt.Wirecolors = wirecolors
            storageobjInt.Wireindices = wireindices

            Return storageobjInt
        End Function



    End Class

End Module
