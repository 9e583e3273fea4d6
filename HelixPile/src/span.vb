' Holds one span of a structural model that runs between positions Li and Lf, and links it to an
' external analysis and to 3D drawing. Cross-sections along the span come from SectionEvolution,
' which is set by modifySection, modifySectionNPrismatic or load. Nodes are added one at a time
' with addNodeStick, and then generateEelementsStick joins each pair of neighbouring nodes with an
' ElasticBeam. The export and save methods write Tcl script or text lines to file number 1, which
' the caller must already have opened. The import methods read result files back into Disps,
' matched to Nodes by index, and the draw methods turn DrawPoints, or the displaced Nodes, into
' vertex and index arrays.
Imports System.Drawing.Point
Imports ZedGraph

Imports CSharp.Vectors2D
Imports CSharp.BridgeAnalysisStructure 

Public Class span
    ''' <summary>
    ''' Li and Lf are the span's start and end positions along the length. load maps normalized
    ''' section positions into this range, and both draw checks treat Lf = Li as nothing to draw.
    ''' </summary>
    Public Li As Double
    Public Lf As Double

    Public id As Integer
    ''' <summary>
    ''' These continuity flags are written by save and read back by load.
    ''' </summary>
    Public contineousStart As Boolean = True
    Public contineousEnd As Boolean = True
    Public Prismatic As Boolean = True
    ''' <summary>
    ''' This list matches SectionEvolution.sectionIds only after modifySection, because
    ''' modifySectionNPrismatic leaves it unchanged.
    ''' </summary>
    Public sectionIds As New List(Of Integer)
    ''' <summary>
    ''' getSectionAt on this object gives the section used for any position L, both when building
    ''' elements and when drawing.
    ''' </summary>
    Public SectionEvolution As New SectionEvolution


    '_____________________________OLD GRAPHICS____________________________________________ 

    Public DrawPoints As New List(Of NodeLORNETIA)

    '''_____________________________NODES__________________________________________
    ''Normalized nodes for drawing 
    Public Nodes As New List(Of NodeLORNETIA)
    '''_____________________________ELEMENTS____________________________________________
    Public Elements As New List(Of Object)
    '''_____________________________Displacements_________________________________________
    Public Disps As New List(Of Displacement)
    Public DispScale As Double

    ''' <summary>
    ''' Each constructor stores only the id and the bounds. Section data is set afterwards.
    ''' </summary>
    Public Sub New(ByRef id As Integer, ByRef li As Double, ByRef lf As Double, ByVal sections As List(Of Object), ByVal xi As List(Of Point))
        Me.id = id
        Me.Li = li
        Me.Lf = lf

    End Sub
    Public Sub New(ByRef id As Integer, ByRef li As Double, ByRef lf As Double, ByVal sections As Object)
        Me.id = id
        Me.Li = li
        Me.Lf = lf
    End Sub


    Public Sub New(ByRef id As Integer, ByRef li As Double, ByRef lf As Double)
        Me.id = id
        Me.Li = li
        Me.Lf = lf
    End Sub

    ''' <summary>
    ''' Changes the id and bounds only. Nodes, draw points and section positions already stored keep
    ''' their old L values.
    ''' </summary>
    Public Sub modifyBasicProperties(ByRef id As Integer, ByRef li As Double, ByRef lf As Double)

        Me.id = id
        Me.Li = li
        Me.Lf = lf

    End Sub


    ''' <summary>
    ''' Copies the id, the bounds, sectionIds and SectionEvolution (through its own CopyMe). Nodes,
    ''' elements, draw points, displacements and the flags are not copied, so the copy starts with
    ''' the field defaults.
    ''' </summary>
    Public Function CopyMe()
        Dim SpanCopy As New span(id, Li, Lf)
        SpanCopy.Li = Li
        SpanCopy.Lf = Lf
        For i = 0 To sectionIds.Count - 1
            SpanCopy.sectionIds.Add(sectionIds(i))
        Next
        SpanCopy.SectionEvolution = SectionEvolution.CopyMe
        Return SpanCopy
    End Function

    ''' <summary>
    ''' Makes the span prismatic: one section at position 0 with type "linear", kept both in
    ''' SectionEvolution and in sectionIds.
    ''' </summary>
    Public Sub modifySection(ByVal sectionId As Integer)

        SectionEvolution.clear()
        SectionEvolution.sectionIds.Add(sectionId)
        SectionEvolution.L.Add(0)
        SectionEvolution.TypeToNext.Add("linear")
        sectionIds.Clear()
        sectionIds.Add(sectionId)
        Prismatic = True

    End Sub

    ''' <summary>
    ''' The l and type lists must have at least as many entries as sectionIds, since they are read
    ''' by the same index. CalculatesParabolaData runs only after every entry has been added.
    ''' </summary>
    Public Sub modifySectionNPrismatic(ByRef sectionIds As List(Of Integer), ByRef l As List(Of Double), ByRef type As List(Of String))

        SectionEvolution.clear()
        For i = 0 To sectionIds.Count - 1
            SectionEvolution.L.Add(l(i))
            SectionEvolution.TypeToNext.Add(type(i))
            SectionEvolution.sectionIds.Add(sectionIds(i))
        Next
        SectionEvolution.CalculatesParabolaData()
        Prismatic = False
    End Sub


    ''' <summary>
    ''' Draw points always get id 0 and are used only by drawSpan, not by the analysis.
    ''' </summary>
    Public Sub DefineDrawPoint(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal L As Double, ByVal Rz As Double)

        DrawPoints.Add(New NodeLORNETIA(0, x, y, z, L, Rz, 0, 0))

    End Sub
    ''' <summary>
    ''' Nodeid is passed ByRef so callers can share one counter across spans. A counter at 10
    ''' creates node 10 and leaves 11 for the next call, which keeps each span's node ids
    ''' consecutive.
    ''' </summary>
    Public Sub addNodeStick(ByRef Nodeid As Integer, ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal L As Double, ByVal Rz As Double)

        Disps.Add(New Displacement)
        Nodes.Add(New NodeLORNETIA(Nodeid, x, y, z, L, Rz, 0, 0))
        Nodeid += 1

    End Sub

    ''' <summary>
    ''' For n nodes this builds n-1 elements, each using the section at its start node's L. Nodes
    ''' must therefore be added in order along the span. Clearing first prevents duplicate elements
    ''' on a rerun, but each run still advances Eleid.
    ''' </summary>
    Public Sub generateEelementsStick(ByRef Eleid As Integer)
        Elements.Clear()
        For i = 0 To Nodes.Count - 2

            Dim sec As Object = SectionEvolution.getSectionAt(Nodes(i).L)

            Elements.Add(New ElasticBeam(Eleid, Nodes(i), Nodes(i + 1), sec.A, sec.E, sec.G, sec.J, sec.Iy, sec.Iz, 0, 0, 1, sec.mass + 20))
            Eleid += 1

        Next
    End Sub

    ''' <summary>
    ''' The load value is negated before each element records it.
    ''' </summary>
    Public Sub exportGravityLoad(ByVal q As Object, ByVal dir As Object)
        For i = 0 To Elements.Count - 1
            Elements(i).recordGravityLoad(-q, dir)
        Next
    End Sub

    Public Sub exportElements()
        For i = 0 To Elements.Count - 1
            Elements(i).record()
        Next
    End Sub

    Public Sub exportNodes()
        For i = 0 To Nodes.Count - 1
            Nodes(i).record()
        Next
    End Sub

    ''' <summary>
    ''' A single recorder covers the range from the first to the last node id, so the node ids must
    ''' be consecutive. The -time option makes the first column the time, which is why the import
    ''' methods start reading at column 1.
    ''' </summary>
    Public Sub exportDisplacementRecorders(ByVal analysisID As Object)
        PrintLine(1, "recorder Node -file AnalysisResults/eq" & analysisID & "span" & id & ".out -time -nodeRange " & Nodes(0).id & " " & Nodes(Nodes.Count - 1).id & " -dof 1 2 3 4 5 6 " & "disp")
    End Sub

    ''' <summary>
    ''' Writes script that opens the mode file, writes one line holding modeid followed by every
    ''' node's eigenvector, and then closes the file. The leading modeid is the column that
    ''' ImportModalRecorders skips.
    ''' </summary>
    Public Sub exportModalRecorders(ByVal modeid As Object)

        PrintLine(1, " set file  [ open " & Chr(34) & "AnalysisResults/Mode" & modeid & "span" & id & ".out" & Chr(34) & " w+]")

        ' modeid is converted to text here, so the line begins with the mode number.
        Dim txtLine As String = modeid
        For i = 0 To Nodes.Count - 1
            txtLine = txtLine & " [nodeEigenvector " & Nodes(i).id & " " & modeid & "]"
        Next
        PrintLine(1, " puts $file " & Chr(34) & txtLine & Chr(34) & " ")
        PrintLine(1, " close $file")

    End Sub

    ''' <summary>
    ''' Reads only the first line of the mode file. After the leading column, each node takes six
    ''' values in the order ux uy uz rx ry rz: node 0 uses columns 1 to 6, node 1 uses columns 7 to
    ''' 12, and so on.
    ''' </summary>
    Public Sub ImportModalRecorders(ByVal url As Object, ByVal modeid As Object)

        Dim Filepath As String = url + "/AnalysisResults/Mode" & modeid & "span" & id & ".out"

        Using sr As New IO.StreamReader(Filepath)
        Dim splitStrings() As String
        Dim n As Integer = 0

        While Not sr.EndOfStream
            splitStrings = sr.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            n += 1
            Dim currentLine As Integer = 1
            For i = 0 To Nodes.Count - 1
                Disps(i).ux = CDbl(splitStrings(currentLine))
                Disps(i).uy = CDbl(splitStrings(currentLine + 1))
                Disps(i).uz = CDbl(splitStrings(currentLine + 2))
                Disps(i).rx = CDbl(splitStrings(currentLine + 3))
                ' ry is stored with its sign flipped. The displacement import does the same, so
                ' both imports feed drawDeformedSpan the same convention.
                Disps(i).ry = -CDbl(splitStrings(currentLine + 4))
                Disps(i).rz = CDbl(splitStrings(currentLine + 5))
                currentLine += 6
            Next
            Exit While
        End While

        End Using

    End Sub
    ''' <summary>
    ''' Line numbers count from 0, so timestep 0 selects the first line of the file. Lines before
    ''' the match are read and ignored. If the file ends first, Disps keeps its previous values.
    ''' </summary>
    Public Sub ImportDisplacementRecorders(ByVal url As Object, ByVal analysisID As Object, ByVal timestep As Object)

        Dim Filepath As String = url + "/AnalysisResults/eq" & analysisID & "span" & id & ".out"

        Using sr As New IO.StreamReader(Filepath)

        Dim splitStrings() As String
        Dim n As Integer = 0

        While Not sr.EndOfStream
            splitStrings = sr.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            n += 1
            ' n has already been incremented for the current line, so n - 1 is that line's
            ' zero-based index.
            If n - 1 = timestep Then
                Dim currentLine As Integer = 1
                For i = 0 To Nodes.Count - 1
                    Disps(i).ux = CDbl(splitStrings(currentLine))
                    Disps(i).uy = CDbl(splitStrings(currentLine + 1))
                    Disps(i).uz = CDbl(splitStrings(currentLine + 2))
                    Disps(i).rx = CDbl(splitStrings(currentLine + 3))
                    Disps(i).ry = -CDbl(splitStrings(currentLine + 4))
                    Disps(i).rz = CDbl(splitStrings(currentLine + 5))
                    currentLine += 6
                Next
                Exit While
            End If
        End While

        End Using

    End Sub
    ''' <summary>
    ''' Returns a one-element list holding the first node, and fails if no nodes exist. InterfaceEnd
    ''' does the same with the last node.
    ''' </summary>
    Public Function InterfaceStart()
        Dim nodesOut As New List(Of NodeLORNETIA)
        nodesOut.Add(Nodes(0))
        Return nodesOut
    End Function

    Public Function InterfaceEnd()
        Dim nodesOut As New List(Of NodeLORNETIA)
        nodesOut.Add(Nodes(Nodes.Count - 1))
        Return nodesOut
    End Function
    ''' <summary>
    ''' Returns True only when sections are defined, draw points exist and the span has nonzero
    ''' length.
    ''' </summary>
    Public Function BoleanDraw()
        If SectionEvolution.sectionIds.Count = 0 Or DrawPoints.Count = 0 Or Lf - Li = 0 Then
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Same test as BoleanDraw, but on Nodes, because deformed drawing uses nodes rather than draw
    ''' points.
    ''' </summary>
    Public Function BoleanDrawDeformed()
        If SectionEvolution.sectionIds.Count = 0 Or Nodes.Count = 0 Or Lf - Li = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' The first draw point's section sizes every buffer, so each later girders(0) must give the
    ''' same vertex and index counts. For example, 3 draw points with numVertex 36 give 108 vertex
    ''' entries.
    ''' </summary>
    Public Function drawSpan(ByRef xm As Double, ByRef ym As Double, ByRef zm As Double)

        Dim sec As DeckSection = SectionEvolution.getSectionAt(DrawPoints(0).L)
        Dim StructureDraw As New GraphicsObjectInt

        Dim numnodes As Integer = DrawPoints.Count
        Dim vertices(numnodes * sec.girders(0).numVertex - 1) As Single
        Dim Wirevertices(numnodes * sec.girders(0).numVertex - 1) As Single
        Dim colors(numnodes * sec.girders(0).numVertex - 1) As Single

        ' Each draw point adds one cap block of numIndices, and each pair of neighbouring points
        ' adds one side block, giving numnodes caps and numnodes-1 sides.
        Dim indices(numnodes * sec.girders(0).numIndices + (numnodes - 1) * sec.girders(0).numSideNdices - 1) As Integer

        Dim Wirecolors(numnodes * sec.girders(0).numVertex - 1) As Single
        Dim Wireindices(numnodes * sec.girders(0).numWireIndices + (numnodes - 1) * sec.girders(0).numWireSideIndices - 1) As Integer

        Dim currentvertex, currentcolor, currentindice, currentWireindice As Integer

        ' The first section is drawn with the side flag False and offset 0, so it adds no side
        ' faces. Each later section passes True and an offset that grows by 12 per section.
        Dim sectionGraphics As SectionGraphicsStorage = sec.girders(0).DrawSection(xm + DrawPoints(0).x, ym + DrawPoints(0).y, zm + DrawPoints(0).z, 0, False, 0, 0, DrawPoints(0).Rz)
        For i = 0 To sectionGraphics.Sectionvertices.Count - 1
            vertices(currentvertex) = sectionGraphics.Sectionvertices(i)
            Wirevertices(currentvertex) = sectionGraphics.Sectionvertices(i)

            currentvertex += 1
            colors(currentcolor) = sectionGraphics.Sectioncolors(i)
            currentcolor += 1
        Next
        For i = 0 To sectionGraphics.Sectionindices.Count - 1
            indices(currentindice) = sectionGraphics.Sectionindices(i)
            currentindice += 1
        Next
        For i = 0 To sectionGraphics.Wireindices.Count - 1
            Wireindices(currentWireindice) = sectionGraphics.Wireindices(i)
            currentWireindice += 1
        Next

        ' Every later point adds its cap indices, side indices and wire side indices. Wire cap
        ' indices are added only at the last point, so the wireframe gets outlines only at the two
        ' ends.
        For i = 1 To DrawPoints.Count - 1
            sec = SectionEvolution.getSectionAt(DrawPoints(i).L)
            sectionGraphics = sec.girders(0).DrawSection(xm + DrawPoints(i).x, ym + DrawPoints(i).y, zm + DrawPoints(i).z, 12 + 12 * (i - 1), True, 0, 0, DrawPoints(i).Rz)

            For j = 0 To sectionGraphics.Sectionvertices.Count - 1
                vertices(currentvertex) = sectionGraphics.Sectionvertices(j)
                Wirevertices(currentvertex) = sectionGraphics.Sectionvertices(j)
                currentvertex += 1
                colors(currentcolor) = sectionGraphics.Sectioncolors(j)
                currentcolor += 1
            Next

            For j = 0 To sectionGraphics.Sectionindices.Count - 1
                indices(currentindice) = sectionGraphics.Sectionindices(j)
                currentindice += 1

            Next

            For j = 0 To sectionGraphics.SideIndices.Count - 1
                indices(currentindice) = sectionGraphics.SideIndices(j)
                currentindice += 1
            Next
            If i = DrawPoints.Count - 1 Then

                For j = 0 To sectionGraphics.Wireindices.Count - 1
                    Wireindices(currentWireindice) = sectionGraphics.Wireindices(j)
                    currentWireindice += 1
                Next

            End If

            For j = 0 To sectionGraphics.WireSideIndices.Count - 1
                Wireindices(currentWireindice) = sectionGraphics.WireSideIndices(j)
                currentWireindice += 1
            Next
        Next

        ' Wirecolors is passed on as allocated, and the wire outline shares its vertex positions
        ' with the solid mesh.
        StructureDraw.vertices = vertices
        StructureDraw.Wirevertices = Wirevertices
        StructureDraw.colors = colors
        StructureDraw.indices = indices
        StructureDraw.Wirecolors = Wirecolors
        StructureDraw.Wireindices = Wireindices

        Return StructureDraw
    End Function

    ''' <summary>
    ''' Mirrors drawSpan, but draws each node moved by its displacement times scale, so scale 0
    ''' gives the undeformed shape. Here the section object draws itself directly, and the index
    ''' arrays are Short, so every stored index must fit in the Short range.
    ''' </summary>
    Public Function drawDeformedSpan(ByVal scale)

        Dim sec As Object = SectionEvolution.getSectionAt(Nodes(0).L)
        Dim StructureDraw As New GraphicsObjectLORNETIA

        Dim numnodes As Integer = Nodes.Count
        Dim vertices(numnodes * sec.numVertex - 1) As Single
        Dim colors(numnodes * sec.numVertex - 1) As Single

        Dim indices(numnodes * sec.numIndices + (numnodes - 1) * sec.numSideNdices - 1) As Short

        Dim Wirecolors(numnodes * sec.numVertex - 1) As Single
        Dim Wireindices(numnodes * sec.numWireIndices + (numnodes - 1) * sec.numWireSideIndices - 1) As Short

        Dim currentvertex, currentcolor, currentindice, currentWireindice As Integer

        ' Translations and the rx and ry rotations come only from the scaled displacement, while
        ' the z rotation adds the scaled rz to the node's own Rz.
        Dim sectionGraphics As SectionGraphicsStorageLORNETIA = sec.DrawSection(Nodes(0).x + scale * Disps(0).ux, Nodes(0).y + scale * Disps(0).uy, Nodes(0).z + scale * Disps(0).uz,
                                                                             0, False, scale * Disps(0).rx, scale * Disps(0).ry, Nodes(0).Rz + scale * Disps(0).rz)
        For i = 0 To sectionGraphics.Sectionvertices.Count - 1
            vertices(currentvertex) = sectionGraphics.Sectionvertices(i)
            currentvertex += 1
            colors(currentcolor) = sectionGraphics.Sectioncolors(i)
            currentcolor += 1
        Next
        For i = 0 To sectionGraphics.Sectionindices.Count - 1
            indices(currentindice) = sectionGraphics.Sectionindices(i)
            currentindice += 1
        Next
        For i = 0 To sectionGraphics.Wireindices.Count - 1
            Wireindices(currentWireindice) = sectionGraphics.Wireindices(i)
            currentWireindice += 1
        Next

        For i = 1 To Nodes.Count - 1
            sec = SectionEvolution.getSectionAt(Nodes(i).L)
            sectionGraphics = sec.DrawSection(Nodes(i).x + scale * Disps(i).ux, Nodes(i).y + scale * Disps(i).uy, Nodes(i).z + scale * Disps(i).uz,
                                              12 + 12 * (i - 1), True, scale * Disps(i).rx, scale * Disps(i).ry, Nodes(i).Rz + scale * Disps(i).rz)
            For j = 0 To sectionGraphics.Sectionvertices.Count - 1
                vertices(currentvertex) = sectionGraphics.Sectionvertices(j)
                currentvertex += 1
                colors(currentcolor) = sectionGraphics.Sectioncolors(j)
                currentcolor += 1
            Next

            For j = 0 To sectionGraphics.Sectionindices.Count - 1
                indices(currentindice) = sectionGraphics.Sectionindices(j)
                currentindice += 1
            Next

            For j = 0 To sectionGraphics.SideIndices.Count - 1
                indices(currentindice) = sectionGraphics.SideIndices(j)
                currentindice += 1
            Next

            If i = Nodes.Count - 1 Then

                For j = 0 To sectionGraphics.Wireindices.Count - 1
                    Wireindices(currentWireindice) = sectionGraphics.Wireindices(j)
                    currentWireindice += 1
                Next

            End If
            For j = 0 To sectionGraphics.WireSideIndices.Count - 1
                Wireindices(currentWireindice) = sectionGraphics.WireSideIndices(j)
                currentWireindice += 1
            Next
        Next

        StructureDraw.vertices = vertices
        StructureDraw.colors = colors
        StructureDraw.indices = indices
        StructureDraw.Wirecolors = Wirecolors
        StructureDraw.Wireindices = Wireindices

        Return StructureDraw
    End Function

    ''' <summary>
    ''' Writes the block that load reads back: the header, both continuity flags, and then either
    ''' one prismatic section id or one "id type L" line per section closed by "}". L values are
    ''' written as stored.
    ''' </summary>
    Public Sub save()
        PrintLine(1, "Span" & id)
        PrintLine(1, "ContinuityLeft " & contineousStart)
        PrintLine(1, "ContinuityRight " & contineousEnd)

        If Prismatic = True Then
            PrintLine(1, "Prism " & SectionEvolution.sectionIds(0))
        Else
            PrintLine(1, "NonPrism{")
            For i = 0 To SectionEvolution.sectionIds.Count - 1
                PrintLine(1, SectionEvolution.sectionIds(i) & " " & SectionEvolution.TypeToNext.Item(i) & " " & SectionEvolution.L(i))
            Next
            PrintLine(1, "}")
        End If
    End Sub

    ''' <summary>
    ''' Reads the lines in the same order save writes them. The header line is discarded, and the
    ''' continuity text ("True"/"False") is converted to Boolean on assignment.
    ''' </summary>
    Public Sub load(ByVal sr)

        Dim splitStrings() As String
        splitStrings = sr.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)

        splitStrings = sr.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        contineousStart = splitStrings(1)
        splitStrings = sr.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        contineousEnd = splitStrings(1)
        splitStrings = sr.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)

        If splitStrings(0) = "Prism" Then
            ' The section id text is converted to Integer when passed.
            modifySection(splitStrings(1))

        ElseIf splitStrings(0) = "NonPrism{" Then
            Dim MeVector As New List(Of Double)
            Dim sectionIds As New List(Of Integer)
            Dim ParabolaType As New List(Of String)
            ' Reads entry lines until a line whose first token is "}", which ends the block
            ' without being stored.
            While Not splitStrings(0) = "}"

                splitStrings = sr.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                If splitStrings(0) = "}" Then
                    Exit While
                End If
                sectionIds.Add(splitStrings(0))
                ParabolaType.Add(splitStrings(1))
                MeVector.Add(CDbl(splitStrings(2)))
            End While
            ' If the positions start at 0 and end at 1, they are treated as normalized and mapped
            ' into Li..Lf. With Li = 10 and Lf = 30, a value of 0.5 becomes 20. Any other set of
            ' values is used as absolute positions, which is what save writes back after such a
            ' mapping.
            If MeVector(0) = 0 And MeVector(MeVector.Count - 1) = 1 Then
                For i = 0 To MeVector.Count - 1
                    MeVector(i) = Li + (Lf - Li) * MeVector(i)
                Next
                modifySectionNPrismatic(sectionIds, MeVector, ParabolaType)

            Else
                modifySectionNPrismatic(sectionIds, MeVector, ParabolaType)

            End If
        End If

    End Sub


End Class
