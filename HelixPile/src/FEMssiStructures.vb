''' <summary>
''' Holds two finite-element model containers and turns them into text files, a Tcl script and
''' drawable arrays. MeshLORNETIA keeps a mesh as plain arrays. CombineMesh merges two such meshes
''' and bridges their interface rings with new four-node elements, while plot and outputMesh dump
''' the arrays as text. FEMssi3D keeps bricks, shell quads and their supporting objects in lists and
''' writes them as a Tcl model script through record. GraphicsComponent turns the same lists into
''' vertex, colour and index arrays, shaded by material only if InputMOdifiedColors has run first.
''' </summary>
Public Class MeshLORNETIA
    ''' <summary>
    ''' One row per node; columns 0 to 2 are written out as its three coordinates.
    ''' </summary>
    Public Nodes(,) As Double
    ''' <summary>
    ''' One row per element: column 0 holds an element number and columns 1 to 4 the four node
    ''' references; only columns 1 to 4 are written to text.
    ''' </summary>
    Public Elements(,) As Integer
    ''' <summary>
    ''' Ordered ring of node references on the mesh's shared boundary; CombineMesh pairs entry i
    ''' here with entry i of the other mesh.
    ''' </summary>
    Public interfaceNodes() As Integer

    ''' <summary>
    ''' plots the mesh
    ''' </summary>
    Public Sub plot(ByVal url, ByVal filename) ' CALL PLOT
        ' Uses file number 1 with a backslash separator, so it must not run while another routine
        ' holds file 1 open, such as record.
        FileOpen(1, url & "\" & filename & ".txt", OpenMode.Output)
        PrintLine(1, " Nodes:")
        For cont = 0 To Nodes.GetUpperBound(0)
            PrintLine(1, Nodes(cont, 0) & "  " & Nodes(cont, 1) & "  " & Nodes(cont, 2))
        Next
        PrintLine(1, " Elements:")
        For cont = 0 To Elements.GetUpperBound(0)
            PrintLine(1, Elements(cont, 1) & "  " & Elements(cont, 2) & "  " & Elements(cont, 3) & "  " & Elements(cont, 4))
        Next
        FileClose(1)
    End Sub

    Public Sub CombineMesh(ByVal mesh1 As MeshLORNETIA, ByVal mesh2 As MeshLORNETIA)
        Dim cont1, cont2 As Integer
        ' The upper bound is the sum of both upper bounds plus 1, giving exactly n1 + n2 rows,
        ' with mesh2's nodes placed after mesh1's.
        ReDim Nodes(mesh1.Nodes.GetUpperBound(0) + mesh2.Nodes.GetUpperBound(0) + 1, 2)
        ' Sized for n1 + n2 + k rows, where k is mesh1's interface count: k - 1 bridging elements
        ' from the loop below plus one closing element. Example: 10 and 6 elements with 4
        ' interface nodes give 20 rows.
        ReDim Elements(mesh1.Elements.GetUpperBound(0) + mesh2.Elements.GetUpperBound(0) + 1 + mesh1.interfaceNodes.GetUpperBound(0) + 1, 4)
        cont1 = 0
        For cont = 0 To mesh1.Nodes.GetUpperBound(0)
            Nodes(cont1, 0) = mesh1.Nodes(cont, 0)
            Nodes(cont1, 1) = mesh1.Nodes(cont, 1)
            Nodes(cont1, 2) = mesh1.Nodes(cont, 2)
            cont1 = cont1 + 1
        Next
        For cont = 0 To mesh2.Nodes.GetUpperBound(0)
            Nodes(cont1, 0) = mesh2.Nodes(cont, 0)
            Nodes(cont1, 1) = mesh2.Nodes(cont, 1)
            Nodes(cont1, 2) = mesh2.Nodes(cont, 2)
            cont1 = cont1 + 1
        Next

        ' Element rows are copied column by column, mesh1's first and then mesh2's, with their
        ' stored node references unchanged.
        cont2 = 0
        For cont = 0 To mesh1.Elements.GetUpperBound(0)
            Elements(cont2, 0) = mesh1.Elements(cont, 0)
            Elements(cont2, 1) = mesh1.Elements(cont, 1)
            Elements(cont2, 2) = mesh1.Elements(cont, 2)
            Elements(cont2, 3) = mesh1.Elements(cont, 3)
            Elements(cont2, 4) = mesh1.Elements(cont, 4)
            cont2 = cont2 + 1
        Next
        For cont = 0 To mesh2.Elements.GetUpperBound(0)
            Elements(cont2, 0) = mesh2.Elements(cont, 0)
            Elements(cont2, 1) = mesh2.Elements(cont, 1)
            Elements(cont2, 2) = mesh2.Elements(cont, 2)
            Elements(cont2, 3) = mesh2.Elements(cont, 3)
            Elements(cont2, 4) = mesh2.Elements(cont, 4)
            cont2 = cont2 + 1
        Next
        ' Each consecutive pair of interface positions (cont - 1, cont) yields one quad spanning
        ' both rings; mesh2.interfaceNodes needs at least as many entries as mesh1's.
        For cont = 1 To mesh1.interfaceNodes.GetUpperBound(0)
            ' The element number is the row position plus 1; in the example above the bridging
            ' rows 16 to 18 are numbered 17 to 19.
            Elements(cont2, 0) = cont2 + 1
            Elements(cont2, 1) = mesh1.interfaceNodes(cont)
            Elements(cont2, 2) = mesh1.interfaceNodes(cont - 1)
            Elements(cont2, 3) = mesh2.interfaceNodes(cont - 1)
            Elements(cont2, 4) = mesh2.interfaceNodes(cont)
            cont2 = cont2 + 1
        Next

        ' The closing element links the last interface position back to position 0, so the
        ' bridging elements form a closed ring; in the example it is row 19, numbered 20.
        Elements(cont2, 0) = cont2 + 1
        Elements(cont2, 1) = mesh1.interfaceNodes(0)
        Elements(cont2, 2) = mesh1.interfaceNodes(mesh1.interfaceNodes.GetUpperBound(0))
        Elements(cont2, 3) = mesh2.interfaceNodes(mesh1.interfaceNodes.GetUpperBound(0))
        Elements(cont2, 4) = mesh2.interfaceNodes(0)
        cont2 = cont2 + 1

    End Sub

    ''' <summary>
    ''' Outputs the mesh nodes and elements as text files
    ''' </summary>
    Public Sub outputMesh(ByVal url)
        ' Same content as plot, but without headers, with single spaces and a forward slash, and
        ' split into two files that reuse file number 1 in turn.
        FileOpen(1, url & "/Nodes.txt", OpenMode.Output)
        For cont = 0 To Nodes.GetUpperBound(0)
            PrintLine(1, Nodes(cont, 0) & " " & Nodes(cont, 1) & " " & Nodes(cont, 2))
        Next
        FileClose(1)
        FileOpen(1, url & "/Elements.txt", OpenMode.Output)
        For cont = 0 To Elements.GetUpperBound(0)
            PrintLine(1, Elements(cont, 1) & " " & Elements(cont, 2) & " " & Elements(cont, 3) & " " & Elements(cont, 4))
        Next
        FileClose(1)
    End Sub
End Class

''' <summary>
''' Solid-plus-shell model: bricks refer to Nodes and shell quads to Nodes3dof, and node ids inside
''' elements are resolved through id-to-position tables built from those lists.
''' </summary>
Public Class FEMssi3D
    'structures
    Public Nodes As New List(Of NodeLORNETIA)
    ''' <summary>
    ''' Per-node colour channels aligned with Nodes by position; filled only by InputMOdifiedColors
    ''' and read by GraphicsComponent when colorenabler is True.
    ''' </summary>
    Private colorR As New List(Of Double)
    Private colorG As New List(Of Double)
    Private colorB As New List(Of Double)
    Public Nodes3dof As New List(Of NodeLORNETIA)
    Public bricks As New List(Of Brick)
    Public quads As New List(Of quad)


    Public equalDOF As New List(Of equalDOF)
    Public boundaryelements As New List(Of boundaryelement)

    Public ndMaterials As New List(Of ndElastic)
    Public sections As New List(Of PlateElasticSection)

    'Loads and masses
    Public Mass() As Double
    Public Damping() As Double
    ''' <summary>
    ''' Set True only when InputMOdifiedColors finds a brick matTag above 1; otherwise
    ''' GraphicsComponent gives every solid node the default colour.
    ''' </summary>
    Public colorenabler As Boolean

    Sub New()
        colorenabler = False
    End Sub

    Sub InputMOdifiedColors()
        ' idcolor maps a node id to its position in Nodes. It is sized from the last node's id, so
        ' no node id may exceed that one, and an empty Nodes list fails here.
        Dim idcolor(Nodes(Nodes.Count - 1).id), maxmat, cont3 As Integer
        maxmat = 0
        colorenabler = False
        colorR.Clear()
        colorG.Clear()
        colorB.Clear()
        For cont1 = 0 To Nodes.Count - 1
            idcolor(Nodes(cont1).id) = cont1
            ' The lists are cleared and refilled on every call. They are indexed by position in Nodes, so only
            ' the first Nodes.Count entries are read.
            colorR.Add(0.8)
            colorG.Add(0.4)
            colorB.Add(0.2)
        Next
        ' maxmat starts at 0, so with no bricks, or only matTag values of 0 and 1, the shading
        ' branch is skipped.
        For cont = 0 To bricks.Count - 1
            maxmat = System.Math.Max(maxmat, bricks(cont).matTag)
        Next
        If maxmat > 1 Then
            colorenabler = True
            For cont1 = 0 To bricks.Count - 1
                Dim cont2 As Integer
                Dim nodes1() As Integer
                nodes1 = {idcolor(bricks(cont1).Node1), idcolor(bricks(cont1).node2), idcolor(bricks(cont1).node3), idcolor(bricks(cont1).node4), idcolor(bricks(cont1).node5), idcolor(bricks(cont1).node6), idcolor(bricks(cont1).node7), idcolor(bricks(cont1).node8)}
                cont2 = 0
                Do
                    cont3 = nodes1(cont2)
                    ' The factor f = (maxmat - matTag + 1) / maxmat darkens the base colour for
                    ' higher tags. A node shared by several bricks keeps the darkest shade, tested
                    ' on red alone because all three channels scale together. Example: maxmat 3
                    ' gives red 0.8, 0.533 and 0.267 for tags 1, 2 and 3.
                    If colorR(cont3) > 0.8 * (maxmat - bricks(cont1).matTag + 1) / maxmat Then
                        colorR(cont3) = 0.8 * (maxmat - bricks(cont1).matTag + 1) / maxmat
                        colorG(cont3) = 0.4 * (maxmat - bricks(cont1).matTag + 1) / maxmat
                        colorB(cont3) = 0.2 * (maxmat - bricks(cont1).matTag + 1) / maxmat
                    End If
                    cont2 = cont2 + 1
                Loop Until cont2 > 7
            Next
        End If

    End Sub

    ''' <summary>
    ''' Stores a modeling tcl command
    ''' </summary>
    Public Sub record(ByVal url, ByVal name)
        ' Writes through file number 1, and each component's record() call runs while it is open.
        ' The order of these loops therefore sets the script order, keeping materials ahead of
        ' nodes and bricks and sections ahead of shell elements.
        FileOpen(1, url & "\" & name & ".tcl", OpenMode.Output)

        PrintLine(1, "model basic -ndm 3 -ndf 3")

        PrintLine(1, vbNewLine & "### Materials")
        For cont1 = 0 To ndMaterials.Count - 1
            ndMaterials(cont1).record()
        Next

        PrintLine(1, vbNewLine & "### Nodes")
        For cont1 = 0 To Nodes.Count - 1
            Nodes(cont1).record()
        Next

        PrintLine(1, vbNewLine & "### Brick elements")
        For cont1 = 0 To bricks.Count - 1
            bricks(cont1).record()
        Next

        PrintLine(1, vbNewLine & "### Boundaries")
        For cont1 = 0 To boundaryelements.Count - 1
            boundaryelements(cont1).record()
        Next

        PrintLine(1, vbNewLine & "### 3DOF components")
        ' A second model builder line follows, so the sections, nodes, equalDOF ties and shells
        ' written after it are declared under -ndf 6, while the earlier solid part stays at -ndf
        ' 3.
        PrintLine(1, "model basic -ndm 3 -ndf 6")

        PrintLine(1, vbNewLine & "### sec material")
        For cont1 = 0 To sections.Count - 1
            sections(cont1).record()
        Next

        PrintLine(1, vbNewLine & "### 3dof nodes")
        For cont1 = 0 To Nodes3dof.Count - 1
            Nodes3dof(cont1).record()
        Next

        PrintLine(1, vbNewLine & "### equal DOFs")
        For cont1 = 0 To equalDOF.Count - 1
            equalDOF(cont1).record()
        Next

        PrintLine(1, vbNewLine & "### Shell Elements")
        For cont1 = 0 To quads.Count - 1
            quads(cont1).record()
        Next

        ' Analysis block: one linear static load step, then printB writes to Kstiffness.txt before
        ' the script exits.
        PrintLine(1, vbNewLine & "# analysis ")
        PrintLine(1, "constraints Transformation")
        PrintLine(1, "numberer Plain")
        PrintLine(1, "system SparseGeneral")
        PrintLine(1, "algorithm Linear")
        PrintLine(1, " integrator LoadControl 1.0")
        PrintLine(1, "analysis Static")
        PrintLine(1, "analyze 1")
        PrintLine(1, "printB -file Kstiffness.txt")
        PrintLine(1, "Exit")

        FileClose(1)

    End Sub

    ''' <summary>
    ''' Returns a GraphicsObjectIntLORNETIA with flat xyz vertices and rgb colours, solid nodes
    ''' first and Nodes3dof after, plus face and wire index lists. Example: 12 nodes, 4 Nodes3dof, 2
    ''' bricks and 1 quad give 48 vertex entries, 52 face indices and 56 wire indices.
    ''' </summary>
    Function GraphicsComponent()

        Dim G As New GraphicsObjectIntLORNETIA
        ' Like idcolor, idvertices relies on the last node carrying the largest id, while
        ' idvertices2 below is sized from the actual maximum Nodes3dof id.
        Dim idvertices(Nodes(Nodes.Count - 1).id) As Integer
        Dim maxid3dof As Integer
        For cont1 = 0 To Nodes3dof.Count - 1
            maxid3dof = System.Math.Max(maxid3dof, Nodes3dof(cont1).id)
        Next
        Dim idvertices2(maxid3dof) As Integer

        ReDim G.vertices(3 * (Nodes.Count + Nodes3dof.Count) - 1)
        ReDim G.colors(3 * (Nodes.Count + Nodes3dof.Count) - 1)
        Dim cont As Integer
        cont = 0
        For cont1 = 0 To Nodes.Count - 1
            G.vertices(cont) = Nodes(cont1).x
            G.vertices(cont + 1) = Nodes(cont1).y
            G.vertices(cont + 2) = Nodes(cont1).z
            If colorenabler = True Then
                G.colors(cont) = colorR(cont1)
                G.colors(cont + 1) = colorG(cont1)
                G.colors(cont + 2) = colorB(cont1)
            Else
                G.colors(cont) = 0.8
                G.colors(cont + 1) = 0.4
                G.colors(cont + 2) = 0.2
            End If
            cont = cont + 3
            idvertices(Nodes(cont1).id) = cont1
        Next
        For cont1 = 0 To Nodes3dof.Count - 1
            G.vertices(cont) = Nodes3dof(cont1).x
            G.vertices(cont + 1) = Nodes3dof(cont1).y
            ' Shell vertices are raised 0.1 in z and coloured grey, so a shell node at a brick
            ' node's coordinates still gets its own visible vertex.
            G.vertices(cont + 2) = Nodes3dof(cont1).z + 0.1
            G.colors(cont) = 0.7
            G.colors(cont + 1) = 0.7
            G.colors(cont + 2) = 0.7
            cont = cont + 3
            ' Offset by Nodes.Count because these vertices are appended after all solid vertices.
            idvertices2(Nodes3dof(cont1).id) = cont1 + Nodes.Count
        Next
        ' Each brick contributes six four-index faces (24 entries) and each quad one face (4
        ' entries).
        ReDim G.indices(bricks.Count * 24 + quads.Count * 4 - 1)
        cont = 0
        ' Faces in order: nodes 1-4, nodes 5-8, then the four sides 1-2-6-5, 2-3-7-6, 3-4-8-7 and
        ' 4-1-5-8.
        For cont1 = 0 To bricks.Count - 1
            G.indices(cont) = idvertices(bricks(cont1).Node1)
            G.indices(cont + 1) = idvertices(bricks(cont1).node2)
            G.indices(cont + 2) = idvertices(bricks(cont1).node3)
            G.indices(cont + 3) = idvertices(bricks(cont1).node4)
            G.indices(cont + 4) = idvertices(bricks(cont1).node5)
            G.indices(cont + 5) = idvertices(bricks(cont1).node6)
            G.indices(cont + 6) = idvertices(bricks(cont1).node7)
            G.indices(cont + 7) = idvertices(bricks(cont1).node8)

            G.indices(cont + 8) = idvertices(bricks(cont1).Node1)
            G.indices(cont + 9) = idvertices(bricks(cont1).node2)
            G.indices(cont + 10) = idvertices(bricks(cont1).node6)
            G.indices(cont + 11) = idvertices(bricks(cont1).node5)

            G.indices(cont + 12) = idvertices(bricks(cont1).node2)
            G.indices(cont + 13) = idvertices(bricks(cont1).node3)
            G.indices(cont + 14) = idvertices(bricks(cont1).node7)
            G.indices(cont + 15) = idvertices(bricks(cont1).node6)

            G.indices(cont + 16) = idvertices(bricks(cont1).node3)
            G.indices(cont + 17) = idvertices(bricks(cont1).node4)
            G.indices(cont + 18) = idvertices(bricks(cont1).node8)
            G.indices(cont + 19) = idvertices(bricks(cont1).node7)

            G.indices(cont + 20) = idvertices(bricks(cont1).node4)
            G.indices(cont + 21) = idvertices(bricks(cont1).Node1)
            G.indices(cont + 22) = idvertices(bricks(cont1).node5)
            G.indices(cont + 23) = idvertices(bricks(cont1).node8)
            cont = cont + 24
        Next
        For cont1 = 0 To quads.Count - 1
            G.indices(cont) = idvertices2(quads(cont1).Node1)
            G.indices(cont + 1) = idvertices2(quads(cont1).node2)
            G.indices(cont + 2) = idvertices2(quads(cont1).node3)
            G.indices(cont + 3) = idvertices2(quads(cont1).node4)
            cont = cont + 4
        Next
        ReDim G.Wirecolors(3 * (Nodes.Count + Nodes3dof.Count) - 1)
        ' Wire indices are line pairs: 12 edges per brick (24 entries) and 4 edges per quad (8
        ' entries).
        ReDim G.Wireindices(bricks.Count * 24 + quads.Count * 8 - 1)
        cont = 0
        For cont1 = 0 To bricks.Count - 1
            ' Edges in order: the 1-2-3-4 loop, the 5-6-7-8 loop, then the four connecting edges
            ' 1-5, 2-6, 3-7 and 4-8.
            G.Wireindices(cont) = idvertices(bricks(cont1).Node1)
            G.Wireindices(cont + 1) = idvertices(bricks(cont1).node2)
            G.Wireindices(cont + 2) = idvertices(bricks(cont1).node2)
            G.Wireindices(cont + 3) = idvertices(bricks(cont1).node3)
            G.Wireindices(cont + 4) = idvertices(bricks(cont1).node3)
            G.Wireindices(cont + 5) = idvertices(bricks(cont1).node4)
            G.Wireindices(cont + 6) = idvertices(bricks(cont1).node4)
            G.Wireindices(cont + 7) = idvertices(bricks(cont1).Node1)

            G.Wireindices(cont + 8) = idvertices(bricks(cont1).node5)
            G.Wireindices(cont + 9) = idvertices(bricks(cont1).node6)
            G.Wireindices(cont + 10) = idvertices(bricks(cont1).node6)
            G.Wireindices(cont + 11) = idvertices(bricks(cont1).node7)
            G.Wireindices(cont + 12) = idvertices(bricks(cont1).node7)
            G.Wireindices(cont + 13) = idvertices(bricks(cont1).node8)
            G.Wireindices(cont + 14) = idvertices(bricks(cont1).node8)
            G.Wireindices(cont + 15) = idvertices(bricks(cont1).node5)

            G.Wireindices(cont + 16) = idvertices(bricks(cont1).Node1)
            G.Wireindices(cont + 17) = idvertices(bricks(cont1).node5)
            G.Wireindices(cont + 18) = idvertices(bricks(cont1).node2)
            G.Wireindices(cont + 19) = idvertices(bricks(cont1).node6)
            G.Wireindices(cont + 20) = idvertices(bricks(cont1).node3)
            G.Wireindices(cont + 21) = idvertices(bricks(cont1).node7)
            G.Wireindices(cont + 22) = idvertices(bricks(cont1).node4)
            G.Wireindices(cont + 23) = idvertices(bricks(cont1).node8)
            cont = cont + 24
        Next
        ' Each quad outline is drawn as four closing segments, looked up through idvertices2 like
        ' the shell faces.
        For cont1 = 0 To quads.Count - 1
            G.Wireindices(cont) = idvertices2(quads(cont1).Node1)
            G.Wireindices(cont + 1) = idvertices2(quads(cont1).node2)
            G.Wireindices(cont + 2) = idvertices2(quads(cont1).node2)
            G.Wireindices(cont + 3) = idvertices2(quads(cont1).node3)
            G.Wireindices(cont + 4) = idvertices2(quads(cont1).node3)
            G.Wireindices(cont + 5) = idvertices2(quads(cont1).node4)
            G.Wireindices(cont + 6) = idvertices2(quads(cont1).node4)
            G.Wireindices(cont + 7) = idvertices2(quads(cont1).Node1)
            cont = cont + 8
        Next

        GraphicsComponent = G

    End Function


End Class
