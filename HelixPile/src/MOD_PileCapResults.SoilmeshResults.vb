' Stores soil mesh results and turns them into data for drawing, and adds to the pile-cap mesh
' results the code that picks a label and a value range for the result chosen by SLabFEMresults.
' SoilmeshResults keeps one value per soil node in the displacement and stress lists, ordered the
' same way as soilNodes, and keeps the eight-node bricks that join those nodes. SmoothingStresses
' rebuilds the stress lists from the bricks. getStressMinMax and getDuMinMax then set the bounds
' that update3d uses to colour the nodes, and getDuMinMax must also run before getDeformScale.
' update3d packs the node positions, colours, colour-bar coordinates, face indices and edge
' indices into one GraphicsObjectInt.
Imports DeepEx
Imports System.Math
Imports Microsoft
Imports netDxf.Entities
Imports HelixPile.ModMain
Imports System.Numerics



Partial Module MOD_PileCapResults

    Partial Public Class PileCapMeshResults




        ''' <summary>
        ''' Builds the colour-bar label for the result chosen by SLabFEMresults. Codes 1 to 3 are
        ''' translations in GeneralInfo.UnitD, 4 and 5 are shear per length, 6 and 7 are moment per
        ''' length, 8 is the raft reaction in UnitS, and 9 to 11 are rotations in radians. The
        ''' function has no As clause, so it returns an Object that holds the String. getminValue
        ''' and getmaxValue use the same codes, so a new result needs a branch in all three.
        ''' </summary>
        Public Function getDesctiption()
            If SLabFEMresults = 1 Then
                getDesctiption = "dx (" & GeneralInfo.UnitD & ")"
            ElseIf SLabFEMresults = 2 Then
                getDesctiption = "dy (" & GeneralInfo.UnitD & ")"
            ElseIf SLabFEMresults = 3 Then
                getDesctiption = "dz (" & GeneralInfo.UnitD & ")"
            ElseIf SLabFEMresults = 4 Then
                getDesctiption = "Qx (" & GeneralInfo.UnitF & "/  " & GeneralInfo.UnitL & ")"
            ElseIf SLabFEMresults = 5 Then
                getDesctiption = "Qy (" & GeneralInfo.UnitF & "/  " & GeneralInfo.UnitL & ")"
            ElseIf SLabFEMresults = 6 Then
                getDesctiption = "Mxx (" & GeneralInfo.UnitM & "/  " & GeneralInfo.UnitL & ")"
            ElseIf SLabFEMresults = 7 Then
                getDesctiption = "Myy (" & GeneralInfo.UnitM & "/  " & GeneralInfo.UnitL & ")"
            ElseIf SLabFEMresults = 8 Then
                getDesctiption = "Reaction at Raft (" & GeneralInfo.UnitS & ")"
            ElseIf SLabFEMresults = 9 Then
                getDesctiption = "rx (rad)"
            ElseIf SLabFEMresults = 10 Then
                getDesctiption = "ry (rad)"
            ElseIf SLabFEMresults = 11 Then
                getDesctiption = "rz (rad)"
            Else
                getDesctiption = ""
            End If
        End Function
        ''' <summary>
        ''' Returns the lower end of the range for the same SLabFEMresults code; code 6, for
        ''' example, returns m11min. The fields are members of this partial class and must be filled
        ''' before the call. Any code outside 1 to 11 gives 0.
        ''' </summary>
        Public Function getminValue()
            If SLabFEMresults = 1 Then
                getminValue = Dxmin
            ElseIf SLabFEMresults = 2 Then
                getminValue = Dymin
            ElseIf SLabFEMresults = 3 Then
                getminValue = Dzmin
            ElseIf SLabFEMresults = 4 Then
                getminValue = q1min
            ElseIf SLabFEMresults = 5 Then
                getminValue = q2min
            ElseIf SLabFEMresults = 6 Then
                getminValue = m11min
            ElseIf SLabFEMresults = 7 Then
                getminValue = m22min
            ElseIf SLabFEMresults = 8 Then
                getminValue = Recmin
            ElseIf SLabFEMresults = 9 Then
                getminValue = Rxmin
            ElseIf SLabFEMresults = 10 Then
                getminValue = Rymin
            ElseIf SLabFEMresults = 11 Then
                getminValue = Rzmin
            Else
                getminValue = 0
            End If
        End Function
        ''' <summary>
        ''' Upper-end counterpart of getminValue, with the same code mapping; code 8, for example,
        ''' returns Recmax. Codes outside 1 to 11 give 0, so the range for such a code is 0 to 0.
        ''' </summary>
        Public Function getmaxValue()
            If SLabFEMresults = 1 Then
                getmaxValue = Dxmax
            ElseIf SLabFEMresults = 2 Then
                getmaxValue = Dymax
            ElseIf SLabFEMresults = 3 Then
                getmaxValue = Dzmax
            ElseIf SLabFEMresults = 4 Then
                getmaxValue = q1max
            ElseIf SLabFEMresults = 5 Then
                getmaxValue = q2max
            ElseIf SLabFEMresults = 6 Then
                getmaxValue = m11max
            ElseIf SLabFEMresults = 7 Then
                getmaxValue = m22max
            ElseIf SLabFEMresults = 8 Then
                getmaxValue = Recmax
            ElseIf SLabFEMresults = 9 Then
                getmaxValue = Rxmax
            ElseIf SLabFEMresults = 10 Then
                getmaxValue = Rymax
            ElseIf SLabFEMresults = 11 Then
                getmaxValue = Rzmax
            Else
                getmaxValue = 0
            End If
        End Function

    End Class

    Partial Friend Class SoilmeshResults

        ''' <summary>
        ''' Node position i in this list pairs with index i in the Dx, Dy, Dz and stress lists.
        ''' update3d reads all of these lists by that shared index.
        ''' </summary>
        Public soilNodes As New List(Of NodeLORNETIA)
        ''' <summary>
        ''' Each brick refers to its eight corners by node id, not by list position. update3d
        ''' converts the ids to positions through its densityNodeId table.
        ''' </summary>
        Public soilbricks As New List(Of Brick)
        ''' <summary>
        ''' Extremes that getDuMinMax and getStressMinMax fill from the per-node lists below.
        ''' update3d passes them as colour ranges, and getDeformScale reads the six displacement
        ''' bounds.
        ''' </summary>
        Public Dxmax As Double
        Public Dxmin As Double
        Public Dymax As Double
        Public Dymin As Double
        Public Dzmax As Double
        Public Dzmin As Double
        Public sxxmax As Double
        Public sxxmin As Double
        Public syymax As Double
        Public syymin As Double
        Public szzmax As Double
        Public szzmin As Double
        Public txymax As Double
        Public txymin As Double
        Public txzmax As Double
        Public txzmin As Double
        Public tyzmax As Double
        Public tyzmin As Double

        ''' <summary>
        ''' One value per node, in soilNodes order. When update3d shows result choice 6, 7 or 8, Dx,
        ''' Dy and Dz must hold at least soilNodes.Count entries, because only sxx's count is
        ''' checked there.
        ''' </summary>
        Public Dx As New List(Of Double)
        Public Dy As New List(Of Double)
        Public Dz As New List(Of Double)
        Public sxx As New List(Of Double)
        Public syy As New List(Of Double)
        Public szz As New List(Of Double)
        Public txy As New List(Of Double)
        Public txz As New List(Of Double)
        Public tyz As New List(Of Double)
        Public Sub getDuMinMax()

            ' Each maximum starts at -1.0E+7 and each minimum at 1.0E+7, so the first value in the
            ' list replaces both. An empty list keeps these starting values, which leaves the
            ' minimum larger than the maximum.
            Dxmax = -1.0E+7
            Dxmin = 1.0E+7
            For i = 0 To Dx.Count - 1
                Dxmax = Max(Dxmax, Dx(i))
                Dxmin = Min(Dxmin, Dx(i))
            Next
            Dymax = -1.0E+7
            Dymin = 1.0E+7
            For i = 0 To Dy.Count - 1
                Dymax = Max(Dymax, Dy(i))
                Dymin = Min(Dymin, Dy(i))
            Next
            Dzmax = -1.0E+7
            Dzmin = 1.0E+7
            For i = 0 To Dz.Count - 1
                Dzmax = Max(Dzmax, Dz(i))
                Dzmin = Min(Dzmin, Dz(i))
            Next
        End Sub

        Public Sub DuInElements()

        End Sub
        ''' <summary>
        ''' Same scan as getDuMinMax, run over the six stress lists. Run it after SmoothingStresses,
        ''' which rebuilds those lists, so that the colour ranges in update3d match the current
        ''' nodal values.
        ''' </summary>
        Public Sub getStressMinMax()

            sxxmax = -1.0E+7
            sxxmin = 1.0E+7
            For i = 0 To sxx.Count - 1
                sxxmax = Max(sxxmax, sxx(i))
                sxxmin = Min(sxxmin, sxx(i))
            Next
            syymax = -1.0E+7
            syymin = 1.0E+7
            For i = 0 To syy.Count - 1
                syymax = Max(syymax, syy(i))
                syymin = Min(syymin, syy(i))
            Next
            szzmax = -1.0E+7
            szzmin = 1.0E+7
            For i = 0 To szz.Count - 1
                szzmax = Max(szzmax, szz(i))
                szzmin = Min(szzmin, szz(i))
            Next
            txymax = -1.0E+7
            txymin = 1.0E+7
            For i = 0 To txy.Count - 1
                txymax = Max(txymax, txy(i))
                txymin = Min(txymin, txy(i))
            Next
            txzmax = -1.0E+7
            txzmin = 1.0E+7
            For i = 0 To txz.Count - 1
                txzmax = Max(txzmax, txz(i))
                txzmin = Min(txzmin, txz(i))
            Next
            tyzmax = -1.0E+7
            tyzmin = 1.0E+7
            For i = 0 To tyz.Count - 1
                tyzmax = Max(tyzmax, tyz(i))
                tyzmin = Min(tyzmin, tyz(i))
            Next
        End Sub
        Public Sub SmoothingStresses()
            ' We take average for nodal forces -- Since nodes in  Bolck elemnet is 8, this is okay.
            ' For other elements, we should think about it.
            Dim SoupCount As Integer() = New Integer(soilNodes.Count - 1) {}
            ' SoupCount has one zeroed counter per node. Each list is cleared and then given one 0
            ' per node, so the bricks can add into a fixed slot for every node position.
            sxx.Clear()
            syy.Clear()
            szz.Clear()
            txy.Clear()
            tyz.Clear()
            txz.Clear()
            For i = 0 To soilNodes.Count - 1
                sxx.Add(0)
                syy.Add(0)
                szz.Add(0)
                txy.Add(0)
                tyz.Add(0)
                txz.Add(0)
            Next
            ' Each brick receives this results object and the shared counter array. The division
            ' below expects that, afterwards, sxx to tyz hold the summed contributions for each
            ' node and SoupCount holds how many were added.
            For i = 0 To soilbricks.Count - 1
                soilbricks(i).UpdateStresses(Me, SoupCount)
            Next
            ' Turns each sum into a mean; for example, a sum of 40 over a count of 4 gives 10. The
            ' / operator divides as Double, so a node with a count of 0 gets NaN for a zero sum or
            ' an infinity for a non-zero sum.
            For i = 0 To soilNodes.Count - 1
                sxx(i) = sxx(i) / SoupCount(i)
                syy(i) = syy(i) / SoupCount(i)
                szz(i) = szz(i) / SoupCount(i)
                txy(i) = txy(i) / SoupCount(i)
                txz(i) = txz(i) / SoupCount(i)
                tyz(i) = tyz(i) / SoupCount(i)
            Next
        End Sub
        ''' <summary>
        ''' Builds the drawable mesh. Node coordinates are shifted by xg, yg and zg, although those
        ''' ByRef arguments are only read. Each node gets a colour and a colour-bar coordinate, and
        ''' each brick adds six quads and twelve edges. The function has no As clause, so the
        ''' GraphicsObjectInt is returned as Object.
        ''' </summary>
        Public Function update3d(ByRef xg As Double, ByRef yg As Double, ByRef zg As Double)

            Dim densityS As New GraphicsObjectInt
            ' Lookup from node id to list position, sized to the id of the last node plus one. It
            ' therefore expects that id to be the largest and every id to be zero or more. A
            ' repeated id keeps the later position.
            Dim densityNodeId As Integer() = New Integer(soilNodes.Last.id) {}

            densityS.vertices = New Single(soilNodes.Count * 3 - 1) {}
            densityS.Wirevertices = New Single(soilNodes.Count * 3 - 1) {}
            densityS.colors = New Single(soilNodes.Count * 3 - 1) {}
            densityS.texcoords = New Single(soilNodes.Count * 2 - 1) {}
            Dim vertIndex As Integer = 0
            Dim colorindex As Integer = 0
            For stressindex = 0 To soilNodes.Count - 1
                ' Filled and outline vertices share the same shifted coordinates, stored as Single
                ' in x, y, z triples, three floats per node.
                densityS.vertices(vertIndex) = CSng(soilNodes(stressindex).x + xg)
                densityS.vertices(vertIndex + 1) = CSng(soilNodes(stressindex).y + yg)
                densityS.vertices(vertIndex + 2) = CSng(soilNodes(stressindex).z + zg)
                densityS.Wirevertices(vertIndex) = CSng(soilNodes(stressindex).x + xg)
                densityS.Wirevertices(vertIndex + 1) = CSng(soilNodes(stressindex).y + yg)
                densityS.Wirevertices(vertIndex + 2) = CSng(soilNodes(stressindex).z + zg)
                vertIndex += 3
                densityNodeId(soilNodes(stressindex).id) = stressindex
            Next
            vertIndex = 0
            colorindex = 0
            ' A result colour is shown when sxx has one entry per node and a choice from 0 to 8 is
            ' made; otherwise the depth bands below colour the nodes.
            Dim ResultColourShown As Boolean = sxx.Count = soilNodes.Count AndAlso SoilFEMresults >= 0 AndAlso SoilFEMresults <= 8
            ' Works out a colour and a bar position for each node. Worked example with no result
            ' colour: a node at z = -30 fails the -8 and -22 tests and passes -50, so it turns
            ' Violet. A node at z = -60 passes none of the tests and keeps the SaddleBrown from
            ' the fallback branch.
            For stressindex = 0 To soilNodes.Count - 1
                Dim aColor As Color
                Dim stressValue As Double
                If sxx.Count = soilNodes.Count Then
                    ' SoilFEMresults 0 to 5 picks a stress component, and 6 to 8 picks a
                    ' displacement. Other values fall back to the layer colours.
                    If SoilFEMresults = 0 Then
                        aColor = Coloring.getColor(sxx(stressindex), sxxmin, sxxmax, False)
                        stressValue = Coloring.getColorBarPosition(sxx(stressindex), sxxmin, sxxmax, False)
                    ElseIf SoilFEMresults = 1 Then
                        aColor = Coloring.getColor(syy(stressindex), syymin, syymax, False)
                        stressValue = Coloring.getColorBarPosition(syy(stressindex), syymin, syymax, False)
                    ElseIf SoilFEMresults = 2 Then
                        aColor = Coloring.getColor(szz(stressindex), szzmin, szzmax, False)
                        stressValue = Coloring.getColorBarPosition(szz(stressindex), szzmin, szzmax, False)
                    ElseIf SoilFEMresults = 3 Then
                        aColor = Coloring.getColor(txy(stressindex), txymin, txymax, False)
                        stressValue = Coloring.getColorBarPosition(txy(stressindex), txymin, txymax, False)
                    ElseIf SoilFEMresults = 4 Then
                        aColor = Coloring.getColor(txz(stressindex), txzmin, txzmax, False)
                        stressValue = Coloring.getColorBarPosition(txz(stressindex), txzmin, txzmax, False)
                    ElseIf SoilFEMresults = 5 Then
                        aColor = Coloring.getColor(tyz(stressindex), tyzmin, tyzmax, False)
                        stressValue = Coloring.getColorBarPosition(tyz(stressindex), tyzmin, tyzmax, False)
                    ElseIf SoilFEMresults = 6 Then
                        aColor = Coloring.getColor(Dx(stressindex), Dxmin, Dxmax, False)
                        stressValue = Coloring.getColorBarPosition(Dx(stressindex), Dxmin, Dxmax, False)
                    ElseIf SoilFEMresults = 7 Then
                        aColor = Coloring.getColor(Dy(stressindex), Dymin, Dymax, False)
                        stressValue = Coloring.getColorBarPosition(Dy(stressindex), Dymin, Dymax, False)
                    ElseIf SoilFEMresults = 8 Then
                        aColor = Coloring.getColor(Dz(stressindex), Dzmin, Dzmax, False)
                        stressValue = Coloring.getColorBarPosition(Dz(stressindex), Dzmin, Dzmax, False)
                    Else
                        stressValue = 0
                        aColor = Color.SaddleBrown
                    End If
                Else
                    stressValue = 0
                    aColor = Color.SaddleBrown
                End If

                ' Depth bands apply only when no result colour is shown. Nodes with z above -8,
                ' -22 or -50 then get the fixed layer colour and bar position 0. The test uses
                ' the raw node z, not z plus zg.
                If ResultColourShown Then
                ElseIf soilNodes(stressindex).z > -8.0 Then
                    stressValue = 0
                    aColor = Color.SaddleBrown
                ElseIf soilNodes(stressindex).z > -22 Then
                    stressValue = 0
                    aColor = Color.YellowGreen
                ElseIf soilNodes(stressindex).z > -50 Then
                    stressValue = 0
                    aColor = Color.Violet
                End If
                ' Converts the 0 to 255 bytes of the Color into 0 to 1 floats, three per node,
                ' aligned with the vertex triples.
                densityS.colors(vertIndex) = CSng(aColor.R / 255.0)
                densityS.colors(vertIndex + 1) = CSng(aColor.G / 255.0)
                densityS.colors(vertIndex + 2) = CSng(aColor.B / 255.0)
                ' Two texture coordinates per node. The first is the bar position limited to the
                ' range 0.01 to 0.99: 1.2 becomes 0.99, -0.3 becomes 0.01 and 0.5 stays 0.5. The
                ' second is always 1.
                densityS.texcoords(colorindex) = CSng(Min(Max(stressValue, 0.01), 0.99))
                densityS.texcoords(colorindex + 1) = 1
                vertIndex += 3
                colorindex += 2
            Next
            ' Each brick adds 24 indices that form six quads of four corners: bottom 1-2-3-4, top
            ' 5-6-7-8, then the sides 1-2-6-5, 2-3-7-6, 3-4-8-7 and 4-1-5-8. The corner ids are
            ' changed into vertex positions through densityNodeId.
            densityS.indices = New Integer(soilbricks.Count * 24 - 1) {}
            vertIndex = 0
            For i = 0 To soilbricks.Count - 1
                densityS.indices(vertIndex) = densityNodeId(soilbricks(i).Node1)
                densityS.indices(vertIndex + 1) = densityNodeId(soilbricks(i).node2)
                densityS.indices(vertIndex + 2) = densityNodeId(soilbricks(i).node3)
                densityS.indices(vertIndex + 3) = densityNodeId(soilbricks(i).node4)
                densityS.indices(vertIndex + 4) = densityNodeId(soilbricks(i).node5)
                densityS.indices(vertIndex + 5) = densityNodeId(soilbricks(i).node6)
                densityS.indices(vertIndex + 6) = densityNodeId(soilbricks(i).node7)
                densityS.indices(vertIndex + 7) = densityNodeId(soilbricks(i).node8)
                densityS.indices(vertIndex + 8) = densityNodeId(soilbricks(i).Node1)
                densityS.indices(vertIndex + 9) = densityNodeId(soilbricks(i).node2)
                densityS.indices(vertIndex + 10) = densityNodeId(soilbricks(i).node6)
                densityS.indices(vertIndex + 11) = densityNodeId(soilbricks(i).node5)
                densityS.indices(vertIndex + 12) = densityNodeId(soilbricks(i).node2)
                densityS.indices(vertIndex + 13) = densityNodeId(soilbricks(i).node3)
                densityS.indices(vertIndex + 14) = densityNodeId(soilbricks(i).node7)
                densityS.indices(vertIndex + 15) = densityNodeId(soilbricks(i).node6)
                densityS.indices(vertIndex + 16) = densityNodeId(soilbricks(i).node3)
                densityS.indices(vertIndex + 17) = densityNodeId(soilbricks(i).node4)
                densityS.indices(vertIndex + 18) = densityNodeId(soilbricks(i).node8)
                densityS.indices(vertIndex + 19) = densityNodeId(soilbricks(i).node7)
                densityS.indices(vertIndex + 20) = densityNodeId(soilbricks(i).node4)
                densityS.indices(vertIndex + 21) = densityNodeId(soilbricks(i).Node1)
                densityS.indices(vertIndex + 22) = densityNodeId(soilbricks(i).node5)
                densityS.indices(vertIndex + 23) = densityNodeId(soilbricks(i).node8)
                vertIndex += 24
            Next
            densityS.Wirecolors = New Single(soilNodes.Count * 3 - 1) {}

            ' Each brick adds 12 line segments as index pairs, which again totals 24 per brick.
            ' The first eight pairs run round the 1-2-3-4 ring and then the 5-6-7-8 ring, and the
            ' last four pairs join 1-5, 2-6, 3-7 and 4-8.
            densityS.Wireindices = New Integer(soilbricks.Count * 24 - 1) {}
            vertIndex = 0
            For i = 0 To soilbricks.Count - 1
                densityS.Wireindices(vertIndex) = densityNodeId(soilbricks(i).Node1)
                densityS.Wireindices(vertIndex + 1) = densityNodeId(soilbricks(i).node2)
                densityS.Wireindices(vertIndex + 2) = densityNodeId(soilbricks(i).node2)
                densityS.Wireindices(vertIndex + 3) = densityNodeId(soilbricks(i).node3)
                densityS.Wireindices(vertIndex + 4) = densityNodeId(soilbricks(i).node3)
                densityS.Wireindices(vertIndex + 5) = densityNodeId(soilbricks(i).node4)
                densityS.Wireindices(vertIndex + 6) = densityNodeId(soilbricks(i).node4)
                densityS.Wireindices(vertIndex + 7) = densityNodeId(soilbricks(i).Node1)
                densityS.Wireindices(vertIndex + 8) = densityNodeId(soilbricks(i).node5)
                densityS.Wireindices(vertIndex + 9) = densityNodeId(soilbricks(i).node6)
                densityS.Wireindices(vertIndex + 10) = densityNodeId(soilbricks(i).node6)
                densityS.Wireindices(vertIndex + 11) = densityNodeId(soilbricks(i).node7)
                densityS.Wireindices(vertIndex + 12) = densityNodeId(soilbricks(i).node7)
                densityS.Wireindices(vertIndex + 13) = densityNodeId(soilbricks(i).node8)
                densityS.Wireindices(vertIndex + 14) = densityNodeId(soilbricks(i).node8)
                densityS.Wireindices(vertIndex + 15) = densityNodeId(soilbricks(i).node5)
                densityS.Wireindices(vertIndex + 16) = densityNodeId(soilbricks(i).Node1)
                densityS.Wireindices(vertIndex + 17) = densityNodeId(soilbricks(i).node5)
                densityS.Wireindices(vertIndex + 18) = densityNodeId(soilbricks(i).node2)
                densityS.Wireindices(vertIndex + 19) = densityNodeId(soilbricks(i).node6)
                densityS.Wireindices(vertIndex + 20) = densityNodeId(soilbricks(i).node3)
                densityS.Wireindices(vertIndex + 21) = densityNodeId(soilbricks(i).node7)
                densityS.Wireindices(vertIndex + 22) = densityNodeId(soilbricks(i).node4)
                densityS.Wireindices(vertIndex + 23) = densityNodeId(soilbricks(i).node8)
                vertIndex += 24
            Next
            ' The graphics object holds its index arrays as positions in the vertex arrays, not as
            ' node ids, so a caller can draw it without the node list.
            Return densityS

        End Function

        ''' <summary>
        ''' Scale factor for drawing the deformed shape. absM is the largest absolute value among
        ''' the six displacement bounds. For example, if Dxmax = 0.02 and Dzmin = -0.05 are the
        ''' largest, absM = 0.05 and the scale is 20.
        ''' </summary>
        Public Function getDeformScale()
            Dim absM As Double = Max(Max(Max(Abs(Dxmax), Abs(Dxmin)), Max(Abs(Dymax), Abs(Dymin))), Max(Abs(Dzmax), Abs(Dzmin)))

            ' If every bound is 0, the Double division gives positive infinity. If getDuMinMax ran
            ' on empty lists, absM is the 1.0E+7 starting value and the scale is 1.0E-7.
            Return (1.0 / absM)
        End Function


    End Class

End Module
