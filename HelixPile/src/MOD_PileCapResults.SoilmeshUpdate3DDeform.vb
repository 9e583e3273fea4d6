' Builds a displayable soil mesh from finite-element results: update3dDeform places each soil node
' at its coordinates shifted by a global offset plus scaled displacements, turns the selected
' result component into a texture coordinate, and emits brick faces and edges as index lists. The
' integer SoilFEMresults selects the component throughout, and getDesctiption, getminValue and
' getmaxValue read it with the same code-to-field mapping, so label, range and mesh agree. Node
' ids become array positions through a lookup built in the first pass, which the face and edge
' passes rely on. The module also declares plain holders for wave and per-stage results.
Partial Module MOD_PileCapResults


    Partial Friend Class SoilmeshResults

        ''' <summary>
        ''' Returns the mesh as an untyped object; vertex and wire-vertex arrays hold x, y, z
        ''' triples in soilNodes order, texcoords hold u, v pairs, and Dx, Dy, Dz need at least one
        ''' entry per node. Example: a node at x = 2 with xg = 10, scale = 100 and Dx = 0.001 is
        ''' placed at x = 12.1.
        ''' </summary>
        Function update3dDeform(ByRef xg As Double, ByRef yg As Double, ByRef zg As Double, ByRef scale As Double)
            Dim ParChordMeshsys As New GraphicsObjectInt
            ' Lookup from node id to position in soilNodes, sized by the last node's id, so no id
            ' used by a brick may exceed it; an empty soilNodes makes the bound -1 and the index
            ' fails here.
            Dim index(soilNodes(soilNodes.Count - 1).id) As Integer
            ReDim ParChordMeshsys.vertices(0 To 3 * (soilNodes.Count) - 1)
            ReDim ParChordMeshsys.Wirevertices(0 To 3 * (soilNodes.Count) - 1)
            ReDim ParChordMeshsys.colors(0 To 3 * (soilNodes.Count) - 1)
            ReDim ParChordMeshsys.texcoords(0 To 2 * (soilNodes.Count) - 1)
            Dim intMeshIndice As Integer = 0
            Dim texIndice As Integer = 0
            For [iN] As Integer = 0 To soilNodes.Count - 1
                ' Displaced position is the original coordinate plus the global offset plus scale
                ' times the displacement; the wireframe buffer below gets the same values.
                ParChordMeshsys.vertices(intMeshIndice) = soilNodes([iN]).x + xg + scale * Dx([iN])
                ParChordMeshsys.vertices(intMeshIndice + 1) = soilNodes([iN]).y + yg + scale * Dy([iN])
                ParChordMeshsys.vertices(intMeshIndice + 2) = soilNodes([iN]).z + zg + scale * Dz([iN])
                ParChordMeshsys.Wirevertices(intMeshIndice) = soilNodes([iN]).x + xg + scale * Dx([iN])
                ParChordMeshsys.Wirevertices(intMeshIndice + 1) = soilNodes([iN]).y + yg + scale * Dy([iN])
                ParChordMeshsys.Wirevertices(intMeshIndice + 2) = soilNodes([iN]).z + zg + scale * Dz([iN])
                intMeshIndice = intMeshIndice + 3
                ' Recorded so that brick node ids can be turned into vertex positions in the face
                ' and edge passes.
                index(soilNodes([iN]).id) = [iN]
            Next

            ' Counters restart because the second pass walks the same per-node slots for colours
            ' and texture coordinates.
            intMeshIndice = 0
            texIndice = 0

            Dim myResult As Double
            For [iN] As Integer = 0 To soilNodes.Count - 1

                ' Results are used only when the stress list has one entry per node; otherwise the
                ' node takes position 0, which clamping turns into u = 0.01.
                If sxx.Count = soilNodes.Count Then
                    Dim myColor As Color

                    ' Codes 0 to 5 pick stress components and 6 to 8 displacement components, each
                    ' placed against its own min and max; any other code gives position 0.
                    If SoilFEMresults = 0 Then
                        myColor = Coloring.getColor(sxx([iN]), sxxmin, sxxmax, False)

                        myResult = Coloring.getColorBarPosition(sxx([iN]), sxxmin, sxxmax, False)

                    ElseIf SoilFEMresults = 1 Then

                        myColor = Coloring.getColor(syy([iN]), syymin, syymax, False)
                        myResult = Coloring.getColorBarPosition(syy([iN]), syymin, syymax, False)

                    ElseIf SoilFEMresults = 2 Then
                        myColor = Coloring.getColor(szz([iN]), szzmin, szzmax, False)
                        myResult = Coloring.getColorBarPosition(szz([iN]), szzmin, szzmax, False)

                    ElseIf SoilFEMresults = 3 Then
                        myColor = Coloring.getColor(txy([iN]), txymin, txymax, False)
                        myResult = Coloring.getColorBarPosition(txy([iN]), txymin, txymax, False)

                    ElseIf SoilFEMresults = 4 Then
                        myColor = Coloring.getColor(txz([iN]), txzmin, txzmax, False)

                        myResult = Coloring.getColorBarPosition(txz([iN]), txzmin, txzmax, False)

                    ElseIf SoilFEMresults = 5 Then
                        myColor = Coloring.getColor(tyz([iN]), tyzmin, tyzmax, False)
                        myResult = Coloring.getColorBarPosition(tyz([iN]), tyzmin, tyzmax, False)
                    ElseIf SoilFEMresults = 6 Then
                        myColor = Coloring.getColor(Dx([iN]), Dxmin, Dxmax, False)
                        myResult = Coloring.getColorBarPosition(Dx([iN]), Dxmin, Dxmax, False)
                    ElseIf SoilFEMresults = 7 Then
                        myColor = Coloring.getColor(Dy([iN]), Dymin, Dymax, False)
                        myResult = Coloring.getColorBarPosition(Dy([iN]), Dymin, Dymax, False)
                    ElseIf SoilFEMresults = 8 Then
                        myColor = Coloring.getColor(Dz([iN]), Dzmin, Dzmax, False)
                        myResult = Coloring.getColorBarPosition(Dz([iN]), Dzmin, Dzmax, False)
                    Else
                        myResult = 0.0#
                        myColor = Color.SaddleBrown

                    End If

                Else
                    myResult = 0.0#
                    Dim myColor As Color = Color.SaddleBrown
                End If

                ' Every vertex gets colour (1, 1, 1) whatever component is chosen, so the result
                ' reaches the mesh only through the texture coordinate.
                ParChordMeshsys.colors(intMeshIndice) = 1
                ParChordMeshsys.colors(intMeshIndice + 1) = 1
                ParChordMeshsys.colors(intMeshIndice + 2) = 1

                ' u is clamped to the range 0.01 to 0.99, so a position of 1.2 becomes 0.99 and
                ' -0.1 becomes 0.01, keeping it just inside the bar's ends; v is fixed at 1.0.
                ParChordMeshsys.texcoords(texIndice) = Math.Min(Math.Max(myResult, 0.01), 0.99)
                ParChordMeshsys.texcoords(texIndice + 1) = 1.0
                intMeshIndice = intMeshIndice + 3

                texIndice = texIndice + 2

            Next

            ' Each brick contributes six faces of four node indices, bottom 1-2-3-4, top 5-6-7-8,
            ' then sides 1-2-6-5, 2-3-7-6, 3-4-8-7 and 4-1-5-8, which gives 24 entries per brick.
            ReDim ParChordMeshsys.indices(0 To 24 * (soilbricks.Count) - 1)
            intMeshIndice = 0
            For icon As Integer = 0 To soilbricks.Count - 1
                ParChordMeshsys.indices(intMeshIndice) = index(soilbricks(icon).Node1)
                ParChordMeshsys.indices(intMeshIndice + 1) = index(soilbricks(icon).node2)
                ParChordMeshsys.indices(intMeshIndice + 2) = index(soilbricks(icon).node3)
                ParChordMeshsys.indices(intMeshIndice + 3) = index(soilbricks(icon).node4)
                ParChordMeshsys.indices(intMeshIndice + 4) = index(soilbricks(icon).node5)
                ParChordMeshsys.indices(intMeshIndice + 5) = index(soilbricks(icon).node6)
                ParChordMeshsys.indices(intMeshIndice + 6) = index(soilbricks(icon).node7)
                ParChordMeshsys.indices(intMeshIndice + 7) = index(soilbricks(icon).node8)
                ParChordMeshsys.indices(intMeshIndice + 8) = index(soilbricks(icon).Node1)
                ParChordMeshsys.indices(intMeshIndice + 9) = index(soilbricks(icon).node2)
                ParChordMeshsys.indices(intMeshIndice + 10) = index(soilbricks(icon).node6)
                ParChordMeshsys.indices(intMeshIndice + 11) = index(soilbricks(icon).node5)
                ParChordMeshsys.indices(intMeshIndice + 12) = index(soilbricks(icon).node2)
                ParChordMeshsys.indices(intMeshIndice + 13) = index(soilbricks(icon).node3)
                ParChordMeshsys.indices(intMeshIndice + 14) = index(soilbricks(icon).node7)
                ParChordMeshsys.indices(intMeshIndice + 15) = index(soilbricks(icon).node6)
                ParChordMeshsys.indices(intMeshIndice + 16) = index(soilbricks(icon).node3)
                ParChordMeshsys.indices(intMeshIndice + 17) = index(soilbricks(icon).node4)
                ParChordMeshsys.indices(intMeshIndice + 18) = index(soilbricks(icon).node8)
                ParChordMeshsys.indices(intMeshIndice + 19) = index(soilbricks(icon).node7)
                ParChordMeshsys.indices(intMeshIndice + 20) = index(soilbricks(icon).node4)
                ParChordMeshsys.indices(intMeshIndice + 21) = index(soilbricks(icon).Node1)
                ParChordMeshsys.indices(intMeshIndice + 22) = index(soilbricks(icon).node5)
                ParChordMeshsys.indices(intMeshIndice + 23) = index(soilbricks(icon).node8)
                intMeshIndice = intMeshIndice + 24
            Next
            ReDim ParChordMeshsys.Wirecolors(0 To 3 * soilNodes.Count - 1)
            ' Twelve edges per brick as index pairs: the four edges of the 1-4 face, the four of
            ' the 5-8 face, then the connecting edges 1-5, 2-6, 3-7 and 4-8.
            ReDim ParChordMeshsys.Wireindices(0 To 24 * soilbricks.Count - 1)

            intMeshIndice = 0
            For icon As Integer = 0 To soilbricks.Count - 1
                ParChordMeshsys.Wireindices(intMeshIndice) = index(soilbricks(icon).Node1)
                ParChordMeshsys.Wireindices(intMeshIndice + 1) = index(soilbricks(icon).node2)

                ParChordMeshsys.Wireindices(intMeshIndice + 2) = index(soilbricks(icon).node2)
                ParChordMeshsys.Wireindices(intMeshIndice + 3) = index(soilbricks(icon).node3)

                ParChordMeshsys.Wireindices(intMeshIndice + 4) = index(soilbricks(icon).node3)
                ParChordMeshsys.Wireindices(intMeshIndice + 5) = index(soilbricks(icon).node4)

                ParChordMeshsys.Wireindices(intMeshIndice + 6) = index(soilbricks(icon).node4)
                ParChordMeshsys.Wireindices(intMeshIndice + 7) = index(soilbricks(icon).Node1)


                ParChordMeshsys.Wireindices(intMeshIndice + 8) = index(soilbricks(icon).node5)
                ParChordMeshsys.Wireindices(intMeshIndice + 9) = index(soilbricks(icon).node6)

                ParChordMeshsys.Wireindices(intMeshIndice + 10) = index(soilbricks(icon).node6)
                ParChordMeshsys.Wireindices(intMeshIndice + 11) = index(soilbricks(icon).node7)

                ParChordMeshsys.Wireindices(intMeshIndice + 12) = index(soilbricks(icon).node7)
                ParChordMeshsys.Wireindices(intMeshIndice + 13) = index(soilbricks(icon).node8)

                ParChordMeshsys.Wireindices(intMeshIndice + 14) = index(soilbricks(icon).node8)
                ParChordMeshsys.Wireindices(intMeshIndice + 15) = index(soilbricks(icon).node5)

                ParChordMeshsys.Wireindices(intMeshIndice + 16) = index(soilbricks(icon).Node1)
                ParChordMeshsys.Wireindices(intMeshIndice + 17) = index(soilbricks(icon).node5)

                ParChordMeshsys.Wireindices(intMeshIndice + 18) = index(soilbricks(icon).node2)
                ParChordMeshsys.Wireindices(intMeshIndice + 19) = index(soilbricks(icon).node6)

                ParChordMeshsys.Wireindices(intMeshIndice + 20) = index(soilbricks(icon).node3)
                ParChordMeshsys.Wireindices(intMeshIndice + 21) = index(soilbricks(icon).node7)

                ParChordMeshsys.Wireindices(intMeshIndice + 22) = index(soilbricks(icon).node4)
                ParChordMeshsys.Wireindices(intMeshIndice + 23) = index(soilbricks(icon).node8)
                intMeshIndice = intMeshIndice + 24
            Next
            Return ParChordMeshsys
        End Function
        ''' <summary>
        ''' Returns the selected component's name with the stress unit for codes 0 to 5 or the
        ''' displacement unit for 6 to 8, and an empty string for any other code.
        ''' </summary>
        Function getDesctiption()
            If SoilFEMresults = 0 Then
                Return "sxx (" + GeneralInfo().UnitS + ")"

            ElseIf SoilFEMresults = 1 Then
                Return "syy (" + GeneralInfo().UnitS + ")"

            ElseIf SoilFEMresults = 2 Then
                Return "szz (" + GeneralInfo().UnitS + ")"

            ElseIf SoilFEMresults = 3 Then
                Return "txy (" + GeneralInfo().UnitS + ")"

            ElseIf SoilFEMresults = 4 Then
                Return "txz (" + GeneralInfo().UnitS + ")"

            ElseIf SoilFEMresults = 5 Then
                Return "tyz (" + GeneralInfo().UnitS + ")"
            ElseIf SoilFEMresults = 6 Then
                Return "ux (" + GeneralInfo().UnitD + ")"
            ElseIf SoilFEMresults = 7 Then
                Return "uy (" + GeneralInfo().UnitD + ")"
            ElseIf SoilFEMresults = 8 Then
                Return "uz (" + GeneralInfo().UnitD + ")"
            Else
                Return ""

            End If


        End Function
        ''' <summary>
        ''' Uses the same code-to-field mapping as update3dDeform and getmaxValue, so a new
        ''' component has to be added to all of them together for range and mesh to agree; unknown
        ''' codes return 0.
        ''' </summary>
        Function getminValue()
            If SoilFEMresults = 0 Then
                Return sxxmin

            ElseIf SoilFEMresults = 1 Then
                Return syymin

            ElseIf SoilFEMresults = 2 Then
                Return szzmin

            ElseIf SoilFEMresults = 3 Then
                Return txymin

            ElseIf SoilFEMresults = 4 Then
                Return txzmin

            ElseIf SoilFEMresults = 5 Then
                Return tyzmin
            ElseIf SoilFEMresults = 6 Then
                Return Dxmin
            ElseIf SoilFEMresults = 7 Then
                Return Dymin
            ElseIf SoilFEMresults = 8 Then
                Return Dzmin
            Else
                Return 0

            End If
        End Function
        ''' <summary>
        ''' Mirrors getminValue; for an unknown code both return 0, giving an empty range.
        ''' </summary>
        Function getmaxValue()
            If SoilFEMresults = 0 Then
                Return sxxmax

            ElseIf SoilFEMresults = 1 Then
                Return syymax

            ElseIf SoilFEMresults = 2 Then
                Return szzmax

            ElseIf SoilFEMresults = 3 Then
                Return txymax

            ElseIf SoilFEMresults = 4 Then
                Return txzmax

            ElseIf SoilFEMresults = 5 Then
                Return tyzmax
            ElseIf SoilFEMresults = 6 Then
                Return Dxmax
            ElseIf SoilFEMresults = 7 Then
                Return Dymax
            ElseIf SoilFEMresults = 8 Then
                Return Dzmax
            Else
                Return 0

            End If
        End Function
    End Class
    Public Class WaveResult
        Public ELTOP As Double
        Public ELBOT As Double
        Public ELMAX As Double
        Public P1max As Double
        Public P2base As Double
        Public q_OverTop As Double
        Public overTopEQ As Integer
        Public MyXML As New MyXML_Result
        ''' <summary>
        ''' PTFT starts as an empty list and MyXML as a new instance, so neither is Nothing after
        ''' construction.
        ''' </summary>
        Public PTFT As New List(Of MOD_RC_Slab.Node3D)
        Public pu_wave_baseR As Double
        Public pu_wave_baseL As Double


    End Class

    Public Structure PileCapStageResults
        Public LAT_XX As LateralPileStagePYresults
        Public LAT_YY As LateralPileStagePYresults
        Public VERT As LateralPileStagePYresults
    End Structure


End Module
