' Models one bridge pier as a vertical column hanging down from startpoint, writes it as OpenSees
' Tcl lines to file number 1, reads analysis output back, and draws it. generateDrawPoints
' rebuilds an 11-point preview whenever position or length changes, while export builds the
' analysis mesh: generateNodes, then the section, then node records, then
' generateElementsFiberModel and element records. The recorder methods name output files that the
' matching import methods read into Disps, which drawDeformedPier scales onto Nodes. save and load
' share one line-based text layout and must stay in step. File number 1 must already be open
' before any method that calls PrintLine(1, ...).
Imports System.IO
Imports Microsoft.Office.Interop

''' <summary>
''' A class that stores the information of a brigde pier in OpenSEES
''' </summary>
Public Class Bent
    ''' <summary>
    ''' Appears in recorder and modal file names as is, and plus one in the export headings, so ids
    ''' 0, 1, 2 print as Bent 1, 2, 3.
    ''' </summary>
    Public id As Integer

    ''' <summary>
    ''' Top of the pier. The column runs Length downward in z from here, and rz turns both the
    ''' element orientation and the drawn sections.
    ''' </summary>
    Public startpoint As pointLornetia
    Public Length As Double
    ''' <summary>
    ''' Queried by elevation through getSectionAt. modifySection and load replace its contents.
    ''' </summary>
    Public SectionEvolution As New PierSectionEvolution
    ''' <summary>
    ''' Number of elements along the pier. generateNodes makes NumMesh + 1 nodes, so the default 5
    ''' gives 6 nodes and 5 elements.
    ''' </summary>
    Public NumMesh As Integer = 5
    ''' <summary>
    ''' Passed unchanged to every FiberElement that generateElementsFiberModel creates.
    ''' </summary>
    Public NumIntg As Integer = 4

    ''' <summary>
    ''' Preview geometry for drawPier and drawPierNew only. It is independent of Nodes and always
    ''' holds 11 points.
    ''' </summary>
    Public DrawPoints As New List(Of NodeLORNETIA)

    ''' <summary>
    ''' Analysis nodes ordered top to bottom, so Nodes(0) is the top and the last entry is the base.
    ''' export rebuilds the list each time.
    ''' </summary>
    Public Nodes As New List(Of NodeLORNETIA)

    ''' <summary>
    ''' Held as Object, so record and recordGravityLoad are bound late.
    ''' </summary>
    Public Elements As New List(Of Object)

    ''' <summary>
    ''' save writes "foundation Fixed" when True and the Surface line with foundationFile when
    ''' False.
    ''' </summary>
    Public fixedFoundation As Boolean = True
    ''' <summary>
    ''' Bound late. load sets it to a surfaceFoundation, and drawFoundation calls into it.
    ''' </summary>
    Public foundation As Object
    ''' <summary>
    ''' File of a surface foundation as load read it, relative to the bent file's folder; save
    ''' writes it back.
    ''' </summary>
    Public foundationFile As String

    Public pilegroupFoundation As Object
    ''' <summary>
    ''' When False, pierDeckConnection must be set before export, drawing or save use it. load
    ''' creates it in that case.
    ''' </summary>
    Public MonolithicConnection As Boolean = True
    Public pierDeckConnection As Object

    ''' <summary>
    ''' Holds one entry per node, index-aligned with Nodes. generateNodes resets it, and the import
    ''' methods overwrite its values.
    ''' </summary>
    Public Disps As New List(Of Displacement)
    Public DispScale As Double
    ''' <summary>
    ''' The three components go to Section.getDamage in drawDeformedPier to colour the top section;
    ''' PierBottomStrain does the same for the base.
    ''' </summary>
    Public PierTopStrain() As Double = {0, 0, 0}
    Public PierBottomStrain() As Double = {0, 0, 0}
    Dim SecTop As Object
    Dim SecBottom As Object
    ''' <summary>
    ''' GetFragilityChart scales its 100 chart intervals by the last element of this list.
    ''' </summary>
    Dim PgaIntervals As New List(Of Double)

    Public PierTopStStrain As New StatisticSet
    Public PierTopConStrain As New StatisticSet
    Public PierBottomStStrain As New StatisticSet
    Public PierBottomConStrain As New StatisticSet

    ''' <summary>
    ''' Steel objects serve limit state 0; the concrete objects serve limit states 1 and 2 in
    ''' GetFragilityChart.
    ''' </summary>
    Public PierTopSteelFragily As New Fragility
    Public PierTopConFragily As New Fragility
    Public PierBottomSteelFragily As New Fragility
    Public PierBottomConFragily As New Fragility

    ''' <summary>
    ''' SectionEvolution stays the empty instance created with the field, so the pier has no section
    ''' until modifySection, modifyPierProperties or load sets one.
    ''' </summary>
    Public Sub New(ByVal startingpoint As pointLornetia, ByVal length As Double, ByVal id As Integer)
        Me.Length = length
        Me.startpoint = startingpoint
        Me.id = id
        generateDrawPoints()

    End Sub

    ''' <summary>
    ''' The draw points hold absolute coordinates taken from startpoint, so they must be rebuilt
    ''' after it moves.
    ''' </summary>
    Public Sub modifyStartingPosition(ByVal startingposition As pointLornetia)
        Me.startpoint = startingposition
        generateDrawPoints()
    End Sub
    Public Sub modifyPierProperties(ByVal SectionEvolution As PierSectionEvolution, ByVal pierlength As Double)
        Me.SectionEvolution = SectionEvolution
        Me.Length = pierlength
        generateDrawPoints()
    End Sub
    ''' <summary>
    ''' Turns the pier into a prism with one section spanning absolute elevations startpoint.z -
    ''' Length to startpoint.z. For z = 10 and Length = 8 that is 2 to 10. The draw points are not
    ''' rebuilt, since they do not depend on sections.
    ''' </summary>
    Public Sub modifySection(ByVal section As Integer)
        SectionEvolution.clear()
        SectionEvolution.sectionIds.Add(section)
        SectionEvolution.Li.Add(startpoint.z - Length)
        SectionEvolution.Lf.Add(startpoint.z)
    End Sub

    ''' <summary>
    ''' Carries over only position, length, id and a copy of the section evolution. Connection,
    ''' foundation, mesh settings, nodes and results take the defaults of a new Bent.
    ''' </summary>
    Public Function copyMe()
        Return New Bent(New pointLornetia(startpoint.x, startpoint.y, startpoint.z, 0), Length, id) With {.SectionEvolution = SectionEvolution.CopyMe}
    End Function

    ''' <summary>
    ''' Uses eleven points at Length/10 spacing from the top down. For z = 10 and Length = 8 the
    ''' elevations are 10, 9.2, ... 2.
    ''' </summary>
    Public Sub generateDrawPoints()
        DrawPoints.Clear()
        For i = 0 To 10
            DrawPoints.Add(New NodeLORNETIA(i, startpoint.x, startpoint.y, startpoint.z - i * Length / 10, 0, 0, 0, 0))
        Next
    End Sub
    ''' <summary>
    ''' Needs Nodes from generateNodes. In the monolithic case it writes two rigidLink beam commands
    ''' from the pier top to the first node of each deck interface; otherwise the connection object
    ''' builds the link from InterfaceNodes.
    ''' </summary>
    Public Sub InterfaceConstruction(ByVal DeckInterfaceEnd As Object, ByVal DeckInterfaceStart As Object, ByVal DeckContineuity As Object)
        If MonolithicConnection Then
            PrintLine(1, " rigidLink beam " & Nodes(0).id & "  " & DeckInterfaceStart(0).id)
            PrintLine(1, " rigidLink beam " & Nodes(0).id & "  " & DeckInterfaceEnd(0).id)
        Else
            Dim InterfaceBentNodes = InterfaceNodes()
            pierDeckConnection.InterfacePierStick(InterfaceBentNodes, DeckInterfaceEnd, DeckInterfaceStart)
        End If
    End Sub
    ''' <summary>
    ''' Returns a new list holding only the top node, the point where the deck attaches.
    ''' </summary>
    Public Function InterfaceNodes()
        Dim Nodess As New List(Of NodeLORNETIA)
        Nodess.Add(Nodes(0))
        Return Nodess
    End Function

    ''' <summary>
    ''' Nodes are offset by xc, yc, zc and numbered from nodeid, which is passed ByRef and left one
    ''' past the last id so the next component keeps counting. Example: NumMesh 5, Length 10, start
    ''' z 10, zc 0 gives z = 10, 8, 6, 4, 2, 0; nodeid 100 gives ids 100 to 105 and returns 106.
    ''' </summary>
    Public Sub generateNodes(ByRef xc As Double, ByRef yc As Double, ByRef zc As Double, ByRef nodeid As Integer)
        Nodes.Clear()
        Disps.Clear()
        For i = 0 To NumMesh
            Disps.Add(New Displacement)
            Nodes.Add(New NodeLORNETIA(nodeid, xc + startpoint.x, yc + startpoint.y, zc + startpoint.z - i * Length / NumMesh, 0, 0, 0, 0))
            nodeid += 1
        Next
    End Sub
    ''' <summary>
    ''' Creates one element per pair of neighbouring nodes, top to bottom, and advances Eleid ByRef
    ''' the same way node ids advance. Must run after generateNodes, because it reads Nodes.
    ''' </summary>
    Public Sub generateElementsFiberModel(ByRef Eleid As Integer)
        Elements.Clear()
        For i = 0 To Nodes.Count - 2
            ' The section comes from the elevation of the element's upper node.
            Dim sec = SectionEvolution.getSectionAt(Nodes(i).z)
            ' The straight-line distance between the two nodes. For a vertical pier this equals
            ' Length / NumMesh.
            Dim L = Math.Sqrt((Nodes(i).x - Nodes(i + 1).x) ^ 2 + (Nodes(i).y - Nodes(i + 1).y) ^ 2 + (Nodes(i).z - Nodes(i + 1).z) ^ 2)
            Dim dirX As Double = 0
            Dim dirY As Double = -1.0#
            Dim dirZ As Double = 0

            ' Rotates the default orientation vector (0, -1, 0) about z by rz, which gives (-sin
            ' rz, -cos rz, 0). For rz = pi/2 that is (-1, about 0, 0). When rz is zero the default
            ' vector is kept.
            If Not startpoint.rz = 0 Then
                dirX = -dirY * Math.Sin(-startpoint.rz)
                dirY *= Math.Cos(-startpoint.rz)
                dirZ = 0
            End If

            Elements.Add(New FiberElement(Eleid, Nodes(i), Nodes(i + 1), L, sec.sectionid, NumIntg, dirX, dirY, dirZ, sec.getMass))
            Eleid += 1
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
    ''' The order is fixed: nodes must exist before they are printed and before elements are
    ''' generated from them. Only the section at the pier top is generated here, and sectionid and
    ''' materialid advance ByRef for later components.
    ''' </summary>
    Public Sub export(ByRef xc As Double, ByRef yc As Double, ByRef zc As Double, ByRef nodeid As Integer, ByRef elementid As Integer, ByRef sectionid As Integer, ByRef materialid As Integer)
        PrintLine(1, "########Bent " & id + 1 & " Section ########")
        generateNodes(xc, yc, zc, nodeid)
        SectionEvolution.getSectionAt(startpoint.z).GenerateSection(sectionid, materialid)

        PrintLine(1, "########Bent " & id + 1 & " nodes ########")
        exportNodes()

        PrintLine(1, "########Bent " & id + 1 & " elements ########")
        generateElementsFiberModel(elementid)
        exportElements()
    End Sub
    ''' <summary>
    ''' Passes q and the constant 2 to each element's recordGravityLoad.
    ''' </summary>
    Public Sub exportGravityLoad(ByVal q)
        For i = 0 To Elements.Count - 1
            Elements(i).recordGravityLoad(q, 2)
        Next
    End Sub
    ''' <summary>
    ''' The -nodeRange from the top id to the bottom id relies on the consecutive ids that
    ''' generateNodes assigns. The file name eq{analysisID}pier{id}.out is the one
    ''' ImportDisplacementRecordersPier opens.
    ''' </summary>
    Public Sub exportDisplacementRecorders(ByVal analysisID)
        PrintLine(1, "recorder Node -file AnalysisResults/eq" & analysisID & "pier" & id & ".out -time -nodeRange " & Nodes(0).id & " " & Nodes(Nodes.Count - 1).id & " -dof 1 2 3 4 5 6 disp")
        If Not MonolithicConnection Then
            pierDeckConnection.exportDisplacementRecorders(analysisID, id)

        End If
    End Sub
    ''' <summary>
    ''' Because of -time, each line holds a time followed by six values per node in node order. The
    ''' line at zero-based position timestep is unpacked into Disps. If the file is shorter than
    ''' that, Disps keep their old values.
    ''' </summary>
    Public Sub ImportDisplacementRecordersPier(ByVal url, ByVal analysisID, ByVal timestep)

        Dim filepath As String = url + "/AnalysisResults/eq" & analysisID & "pier" & id & ".out"
        Dim sr As StreamReader = New StreamReader(filepath)
        Dim line() As String
        Dim timestepcounter As Integer = 0
        While sr.EndOfStream = False
            line = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            timestepcounter += 1
            If (timestepcounter - 1) = timestep Then
                ' Starts at 1 to skip the time column. Node v then reads tokens 1 + 6v through 6 +
                ' 6v, so node 2 uses tokens 13 to 18.
                Dim lnumber = 1
                For v = 0 To Nodes.Count - 1
                    Disps(v).ux = line(lnumber)
                    Disps(v).uy = line(lnumber + 1)
                    Disps(v).uz = line(lnumber + 2)
                    Disps(v).rx = line(lnumber + 3)
                    ' Stores the y rotation with its sign reversed; the modal import does the
                    ' same.
                    Disps(v).ry = -line(lnumber + 4)
                    Disps(v).rz = line(lnumber + 5)
                    lnumber = lnumber + 6
                Next
                ' Stops at the requested step, so later lines are never read.
                Exit While
            End If
        End While

        sr.Close()
    End Sub

    ''' <summary>
    ''' Writes Tcl that opens Mode{modeid}pier{id}.out and puts a single line. That line is the mode
    ''' number followed by nodeEigenvector for each node; Chr(34) supplies the quotes.
    ''' </summary>
    Public Sub exportModalRecorders(ByVal modeid)
        PrintLine(1, " set file  [ open " & Chr(34) & "AnalysisResults/Mode" & modeid & "pier" & id & ".out" & Chr(34) & " w+]")

        Dim str As String = modeid
        For i = 0 To Nodes.Count - 1
            str &= " [nodeEigenvector " & Nodes(i).id & " " & modeid & "]"
        Next
        PrintLine(1, " puts $file " & Chr(34) & str & Chr(34) & " ")
        PrintLine(1, " close $file")
    End Sub
    Public Sub ImportModalRecorders(ByVal url, ByVal modeid)
        importModalRecordersBents(url, modeid)
    End Sub
    ''' <summary>
    ''' Reads only the first line, because the loop always exits after one pass. The leading mode
    ''' number is skipped by starting at token 1, and six values are taken per node as in the
    ''' displacement import.
    ''' </summary>
    Public Sub importModalRecordersBents(ByVal url, ByVal modeid)
        Dim filepath As String = url + "/AnalysisResults/Mode" & modeid & "pier" & id & ".out"
        Dim sr As StreamReader = New StreamReader(filepath)
        Dim line() As String
        Dim timestepcounter As Integer = 0
        While sr.EndOfStream = False
            line = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            timestepcounter += 1
            Dim lnumber = 1
            For v = 0 To Nodes.Count - 1
                Disps(v).ux = line(lnumber)
                Disps(v).uy = line(lnumber + 1)
                Disps(v).uz = line(lnumber + 2)
                Disps(v).rx = line(lnumber + 3)
                Disps(v).ry = -line(lnumber + 4)
                Disps(v).rz = line(lnumber + 5)
                lnumber = lnumber + 6
            Next
            Exit While
        End While

        sr.Close()
    End Sub
    ''' <summary>
    ''' The labels "top" and "bottom" are the location strings GetFragilityChart compares against.
    ''' </summary>
    Public Function GetPerformanceMonitoredLocations()

        Return New PerformanceLocation("pier " & id, {"top", "bottom"})

    End Function
    Public Sub draw2D()

    End Sub
    ''' <summary>
    ''' Places the foundation below the pier base, at startpoint.z - Length, lowered a further hc.
    ''' The y coordinate is passed before x.
    ''' </summary>
    Public Sub drawFoundation(ByVal hc, ByVal camera)
        Dim foundationGraphics = foundation.drawFoundation(startpoint.y, startpoint.x, startpoint.z - Length - hc)
        foundationGraphics.drawGraphics()
        foundationGraphics.drawWire(camera)
    End Sub
    Public Sub draw(ByVal ho As Double, ByVal camera As Object, ByVal xm As Double, ByVal ym As Double, ByVal zm As Double)
        drawPierNew(ho, camera, xm, ym, zm)

    End Sub
    ''' <summary>
    ''' Builds one mesh of cross sections stacked along DrawPoints, with 16-bit indices. The shift
    ''' is ho, plus the connection height ho when the pier is not monolithic. Buffers are sized for
    ''' every section's cap indices plus side indices for each gap between neighbouring sections.
    ''' </summary>
    Public Sub drawPier(ByVal ho As Double, ByVal camera As Object, ByVal xm As Double, ByVal ym As Double, ByVal zm As Double)
        Dim hpier As Double

        If MonolithicConnection Then
            hpier = ho
        Else
            hpier = ho + pierDeckConnection.ho
        End If

        Dim graphicsObjectLORNETIA As New GraphicsObjectLORNETIA
        Dim drawPointsCount As Integer = DrawPoints.Count
        Dim Section = SectionEvolution.getSectionAt(startpoint.z)

        Dim vertices(drawPointsCount * Section.numVertex - 1) As Single
        Dim colors(drawPointsCount * Section.numVertex - 1) As Single
        Dim indices(((drawPointsCount * Section.numIndices) + (drawPointsCount - 1) * Section.numSideNdices) - 1) As Int16

        Dim verticesWire(drawPointsCount * Section.numVertex - 1) As Single
        Dim indicesWire(((drawPointsCount * Section.numWireIndices) + (drawPointsCount - 1) * Section.numWireSideIndices) - 1) As Int16

        Dim verticesCounter As Integer = 0
        Dim colorsCounter As Integer = 0
        Dim indicesCounter As Integer = 0
        Dim wireIndicesCounter As Integer = 0

        ' The top section gets vertex base 0 and the False flag, so no side faces join it to a
        ' section above.
        Dim StorageSectionEnd As SectionGraphicsStorageLORNETIA = Section.DrawSection(xm + DrawPoints(0).x, ym + DrawPoints(0).y, zm + DrawPoints(0).z - hpier, 0, False, 0, 0, startpoint.rz)

        graphicsObjectLORNETIA.renderingStyle = StorageSectionEnd.renderingstyle

        For i = 0 To StorageSectionEnd.Sectionvertices.Count - 1           'save the section vertices, colors, and indices
            vertices(verticesCounter) = StorageSectionEnd.Sectionvertices(i)
            verticesCounter += 1

            colors(colorsCounter) = StorageSectionEnd.Sectioncolors(i)
            colorsCounter += 1
        Next
        For i = 0 To StorageSectionEnd.Sectionindices.Count - 1
            indices(indicesCounter) = StorageSectionEnd.Sectionindices(i)
            indicesCounter += 1
        Next

        For i = 0 To StorageSectionEnd.Wireindices.Count - 1
            indicesWire(wireIndicesCounter) = StorageSectionEnd.Wireindices(i)
            wireIndicesCounter += 1
        Next
        For i = 1 To DrawPoints.Count - 1
            ' The vertex base i * numVertex / 3 assumes three floats per vertex. With numVertex
            ' 60, each section adds 20 vertices, so section 2 starts at vertex 40.
            Dim StorageSectionContinuity As SectionGraphicsStorageLORNETIA = Section.DrawSection(xm + DrawPoints(i).x, ym + DrawPoints(i).y, zm + DrawPoints(i).z - hpier, Section.numVertex / 3 + (Section.numVertex / 3) * (i - 1), True, 0, 0, startpoint.rz)
            For j = 0 To StorageSectionContinuity.Sectionvertices.Count - 1
                vertices(verticesCounter) = StorageSectionContinuity.Sectionvertices(j)
                verticesCounter += 1

                colors(colorsCounter) = StorageSectionContinuity.Sectioncolors(j)
                colorsCounter += 1

            Next

            For j = 0 To StorageSectionContinuity.Sectionindices.Count - 1
                indices(indicesCounter) = StorageSectionContinuity.Sectionindices(j)
                indicesCounter += 1
            Next

            For j = 0 To StorageSectionContinuity.SideIndices.Count - 1 'save the side indices
                indices(indicesCounter) = StorageSectionContinuity.SideIndices(j)
                indicesCounter += 1
            Next

            ' Cap wire outlines are added only for the top and bottom sections; the sections
            ' between contribute only side wire lines.
            If i = DrawPoints.Count - 1 Then
                For j = 0 To StorageSectionContinuity.Wireindices.Count - 1
                    indicesWire(wireIndicesCounter) = StorageSectionContinuity.Wireindices(j)
                    wireIndicesCounter += 1
                Next
            End If
            For j = 0 To StorageSectionContinuity.WireSideIndices.Count - 1
                indicesWire(wireIndicesCounter) = StorageSectionContinuity.WireSideIndices(j)
                wireIndicesCounter += 1
            Next
        Next

        graphicsObjectLORNETIA.vertices = vertices
        graphicsObjectLORNETIA.colors = colors
        graphicsObjectLORNETIA.indices = indices
        graphicsObjectLORNETIA.Wirecolors = verticesWire
        graphicsObjectLORNETIA.Wireindices = indicesWire

        graphicsObjectLORNETIA.drawGraphics()
        graphicsObjectLORNETIA.drawWire(camera)

    End Sub
    ''' <summary>
    ''' Follows the same layout as drawPier but uses DrawSection3D, with 32-bit indices that allow
    ''' more vertices than Int16 can address. It also fills a separate wire vertex buffer from
    ''' Wirevertices.
    ''' </summary>
    Public Sub drawPierNew(ByVal ho As Double, ByVal camera As Object, ByVal xm As Double, ByVal ym As Double, ByVal zm As Double)

        Dim hpier As Double

        If MonolithicConnection Then
            hpier = ho
        Else
            hpier = ho + pierDeckConnection.ho
        End If

        Dim graphicsObjectLORNETIA As New GraphicsObjectInt
        Dim drawPointsCount As Integer = DrawPoints.Count
        Dim Section = SectionEvolution.getSectionAt(startpoint.z)
        ' Called before numVertex and the index counts are read, because every buffer size below
        ' depends on them.
        Section.adjustNumVertexes()

        Dim vertices(drawPointsCount * Section.numVertex - 1) As Single
        Dim verticesWire(drawPointsCount * Section.numVertex - 1) As Single
        Dim colors(drawPointsCount * Section.numVertex - 1) As Single
        Dim indices(((drawPointsCount * Section.numIndices) + (drawPointsCount - 1) * Section.numSideNdices) - 1) As Int32
        Dim colorsWire(drawPointsCount * Section.numVertex - 1) As Single

        Dim indicesWire(((drawPointsCount * Section.numWireIndices) + (drawPointsCount - 1) * Section.numWireSideIndices) - 1) As Int32

        Dim verticesCounter As Integer = 0
        Dim colorsCounter As Integer = 0
        Dim indicesCounter As Integer = 0
        Dim wireIndicesCounter As Integer = 0

        Dim StorageSectionEnd As SectionGraphicsStorage = Section.DrawSection3D(xm + DrawPoints(0).x, ym + DrawPoints(0).y, zm + DrawPoints(0).z - hpier, 0, False, 0, 0, startpoint.rz, 0)

        graphicsObjectLORNETIA.renderingStyle = StorageSectionEnd.renderingstyle

        For i = 0 To StorageSectionEnd.Sectionvertices.Count - 1           'save the section vertices, colors, and indices
            vertices(verticesCounter) = StorageSectionEnd.Sectionvertices(i)
            verticesWire(verticesCounter) = StorageSectionEnd.Wirevertices(i)
            verticesCounter += 1
            colors(colorsCounter) = StorageSectionEnd.Sectioncolors(i)
            colorsCounter += 1
        Next

        For i = 0 To StorageSectionEnd.Sectionindices.Count - 1
            indices(indicesCounter) = StorageSectionEnd.Sectionindices(i)
            indicesCounter += 1
        Next

        For i = 0 To StorageSectionEnd.Wireindices.Count - 1
            indicesWire(wireIndicesCounter) = StorageSectionEnd.Wireindices(i)
            wireIndicesCounter += 1
        Next
        For i = 1 To DrawPoints.Count - 1
            Dim StorageSectionContinuity As SectionGraphicsStorage = Section.DrawSection3D(xm + DrawPoints(i).x, ym + DrawPoints(i).y, zm + DrawPoints(i).z - hpier, Section.numVertex / 3 + (Section.numVertex / 3) * (i - 1), True, 0, 0, startpoint.rz, 0)
            For j = 0 To StorageSectionContinuity.Sectionvertices.Count - 1
                vertices(verticesCounter) = StorageSectionContinuity.Sectionvertices(j)
                verticesWire(verticesCounter) = StorageSectionContinuity.Wirevertices(j)
                verticesCounter += 1

                colors(colorsCounter) = StorageSectionContinuity.Sectioncolors(j)
                colorsCounter += 1

            Next

            For j = 0 To StorageSectionContinuity.Sectionindices.Count - 1
                indices(indicesCounter) = StorageSectionContinuity.Sectionindices(j)
                indicesCounter += 1
            Next

            For j = 0 To StorageSectionContinuity.SideIndices.Count - 1 'save the side indices
                indices(indicesCounter) = StorageSectionContinuity.SideIndices(j)
                indicesCounter += 1
            Next

            If i = drawPointsCount - 1 Then
                For j = 0 To StorageSectionContinuity.Wireindices.Count - 1
                    indicesWire(wireIndicesCounter) = StorageSectionContinuity.Wireindices(j)
                    wireIndicesCounter += 1
                Next
            End If
            For j = 0 To StorageSectionContinuity.WireSideIndices.Count - 1
                indicesWire(wireIndicesCounter) = StorageSectionContinuity.WireSideIndices(j)
                wireIndicesCounter += 1
            Next
        Next

        graphicsObjectLORNETIA.vertices = vertices
        graphicsObjectLORNETIA.colors = colors
        graphicsObjectLORNETIA.indices = indices
        graphicsObjectLORNETIA.Wirecolors = colorsWire
        graphicsObjectLORNETIA.Wireindices = indicesWire

        graphicsObjectLORNETIA.drawGraphics()
        graphicsObjectLORNETIA.drawWire(camera)

    End Sub


    ''' <summary>
    ''' Returns False when there is no section evolution or the length is zero, and True otherwise.
    ''' </summary>
    Public Function BoleanDraw()

        If IsNothing(SectionEvolution) Or Length = 0 Then
            Return False
        Else
            Return True
        End If

    End Function


    ''' <summary>
    ''' Draws the analysis mesh instead of the preview. It requires Nodes and filled Disps of equal
    ''' count. Each section is moved by scale times its translations and turned by scale times its
    ''' rotations plus rz. For scale 50 and ux 0.002 the offset is 0.1.
    ''' </summary>
    Public Sub drawDeformedPier(ByVal ho As Object, ByVal scale As Object, ByVal camera As Object)

        Dim hpier As Double

        If MonolithicConnection Then
            hpier = ho
        Else
            hpier = ho + pierDeckConnection.ho
        End If

        Dim graphicsObjectLORNETIA As New GraphicsObjectLORNETIA
        Dim drawPointsCount As Integer = Nodes.Count
        Dim Section = SectionEvolution.getSectionAt(startpoint.z)

        Dim vertices(drawPointsCount * Section.numVertex - 1) As Single
        Dim colors(drawPointsCount * Section.numVertex - 1) As Single
        Dim indices(((drawPointsCount * Section.numIndices) + (drawPointsCount - 1) * Section.numSideNdices) - 1) As Int16

        Dim verticesWire(drawPointsCount * Section.numVertex - 1) As Single
        Dim indicesWire(((drawPointsCount * Section.numWireIndices) + (drawPointsCount - 1) * Section.numWireSideIndices) - 1) As Int16

        Dim verticesCounter As Integer = 0
        Dim colorsCounter As Integer = 0
        Dim indicesCounter As Integer = 0
        Dim wireIndicesCounter As Integer = 0

        ' Damage is computed once per end. Only the first and last sections receive it; the
        ' sections between are drawn without a damage argument.
        Dim topDamage = Section.getDamage(PierTopStrain)
        Dim bottomDamage = Section.getDamage(PierBottomStrain)
        Dim StorageSectionEnd As SectionGraphicsStorageLORNETIA = Section.DrawSection(Nodes(0).x + (scale * (Disps(0).ux)), Nodes(0).y + scale * (Disps(0).uy), Nodes(0).z + scale * (Disps(0).uz) - hpier, 0, False, scale * Disps(0).rx, scale * Disps(0).ry, scale * Disps(0).rz + startpoint.rz, topDamage)

        graphicsObjectLORNETIA.renderingStyle = StorageSectionEnd.renderingstyle

        For i = 0 To StorageSectionEnd.Sectionvertices.Count - 1           'save the section vertices, colors, and indices
            vertices(verticesCounter) = StorageSectionEnd.Sectionvertices(i)
            verticesCounter += 1

            colors(colorsCounter) = StorageSectionEnd.Sectioncolors(i)
            colorsCounter += 1
        Next
        For i = 0 To StorageSectionEnd.Sectionindices.Count - 1
            indices(indicesCounter) = StorageSectionEnd.Sectionindices(i)
            indicesCounter += 1
        Next

        For i = 0 To StorageSectionEnd.Wireindices.Count - 1
            indicesWire(wireIndicesCounter) = StorageSectionEnd.Wireindices(i)
            wireIndicesCounter += 1
        Next

        For i = 1 To Nodes.Count - 1 'for the intermediate sections
            ' The last node is the base, so it takes bottomDamage.
            If i = Nodes.Count - 1 Then
                StorageSectionEnd = Section.DrawSection(Nodes(i).x + (scale * (Disps(i).ux)), Nodes(i).y + scale * (Disps(i).uy), Nodes(i).z + scale * (Disps(i).uz) - hpier, Section.numVertex / 3 + (Section.numVertex / 3) * (i - 1), True, scale * Disps(i).rx, scale * Disps(i).ry, scale * Disps(i).rz + startpoint.rz, bottomDamage)
            Else
                StorageSectionEnd = Section.DrawSection(Nodes(i).x + (scale * (Disps(i).ux)), Nodes(i).y + scale * (Disps(i).uy), Nodes(i).z + scale * (Disps(i).uz) - hpier, Section.numVertex / 3 + (Section.numVertex / 3) * (i - 1), True, scale * Disps(i).rx, scale * Disps(i).ry, scale * Disps(i).rz + startpoint.rz)
            End If
            For j = 0 To StorageSectionEnd.Sectionvertices.Count - 1 'save the vertices and colors of the section
                vertices(verticesCounter) = StorageSectionEnd.Sectionvertices(j)
                verticesCounter += 1
                colors(colorsCounter) = StorageSectionEnd.Sectioncolors(j)
                colorsCounter += 1
            Next

            For j = 0 To StorageSectionEnd.Sectionindices.Count - 1 'save the section indices
                indices(indicesCounter) = StorageSectionEnd.Sectionindices(j)
                indicesCounter += 1
            Next

            For j = 0 To StorageSectionEnd.SideIndices.Count - 1 'save the side indices
                indices(indicesCounter) = StorageSectionEnd.SideIndices(j)
                indicesCounter += 1
            Next
            If i = Nodes.Count - 1 Then
                For j = 0 To StorageSectionEnd.Wireindices.Count - 1
                    indicesWire(wireIndicesCounter) = StorageSectionEnd.Wireindices(j)
                    wireIndicesCounter += 1
                Next
            End If

            For j = 0 To StorageSectionEnd.WireSideIndices.Count - 1
                indicesWire(wireIndicesCounter) = StorageSectionEnd.WireSideIndices(j)
                wireIndicesCounter += 1
            Next
        Next
        graphicsObjectLORNETIA.vertices = vertices
        graphicsObjectLORNETIA.colors = colors
        graphicsObjectLORNETIA.indices = indices

        graphicsObjectLORNETIA.Wirecolors = verticesWire
        graphicsObjectLORNETIA.Wireindices = indicesWire

        graphicsObjectLORNETIA.drawGraphics()
        graphicsObjectLORNETIA.drawWire(camera)

    End Sub

    ''' <summary>
    ''' Uses 100 chart intervals at i/100 of the last PGA value; a last value of 0.8 gives 0.008,
    ''' 0.016, ... 0.8. "top" uses the section at startpoint.z and "bottom" the section at
    ''' startpoint.z - Length. Any other location or limit state draws nothing.
    ''' </summary>
    Public Sub GetFragilityChart(ByVal chart1, ByVal chart2, ByVal location, ByVal limitstate)
        Dim intervals As New List(Of Double)
        For i = 1 To 100
            intervals.Add(i / 100 * PgaIntervals(PgaIntervals.Count - 1))
        Next
        If location = "top" Then
            Dim Section = SectionEvolution.getSectionAt(startpoint.z)
            If limitstate = 0 Then

                PierTopSteelFragily.ChartPlotFragility(chart1, " Probability of Surpasing Limit State I, P(es,max>ey) ", intervals, Section.limistate(limitstate))
                PierTopSteelFragily.ChartPlotDistribution(chart2, "Maximum reinforcement strain", intervals, Section.limistate(limitstate))
            ElseIf limitstate = 1 Then

                PierTopConFragily.ChartPlotFragility(chart1, " Probability of Surpasing Limit State II, P(ec,max>ec) ", intervals, Section.limistate(limitstate))
                PierTopConFragily.ChartPlotDistribution(chart2, "Minimum confined concrete strain", intervals, Section.limistate(limitstate))
            ElseIf limitstate = 2 Then

                PierTopConFragily.ChartPlotFragility(chart1, "Probability of Surpasing Limit State III, P(ec,max>ecu)", intervals, Section.limistate(limitstate))
                PierTopConFragily.ChartPlotDistribution(chart2, "Minimum confined concrete strain", intervals, Section.limistate(limitstate))
            End If
        ElseIf location = "bottom" Then
            Dim Section = SectionEvolution.getSectionAt(startpoint.z - Length)
            If limitstate = 0 Then
                PierBottomSteelFragily.ChartPlotFragility(chart1, " Probability of Surpasing Limit State I, P(es,max>ey) ", intervals, Section.limistate(limitstate))
                PierBottomSteelFragily.ChartPlotDistribution(chart2, "Maximum reinforcement strain", intervals, Section.limistate(limitstate))
            ElseIf limitstate = 1 Then
                PierBottomConFragily.ChartPlotFragility(chart1, " Probability of Surpasing Limit State II, P(ec,max>ec) ", intervals, Section.limistate(limitstate))
                PierBottomConFragily.ChartPlotDistribution(chart2, "Minimum confined concrete strain", intervals, Section.limistate(limitstate))
            ElseIf limitstate = 2 Then
                PierBottomConFragily.ChartPlotFragility(chart1, "Probability of Surpasing Limit State III, P(ec,max>ecu)", intervals, Section.limistate(limitstate))
                PierBottomConFragily.ChartPlotDistribution(chart2, "Minimum confined concrete strain", intervals, Section.limistate(limitstate))
            End If
        End If

    End Sub

    Public Sub optimize()


    End Sub
    ''' <summary>
    ''' Writes a grid to file number 2. The reference is taken at the finest setting, 40 elements
    ''' and 10 integration points. Each of the 38 x 9 = 342 combinations then adds a line "Nmesh
    ''' Nintg left right". Finally closes the file even if a step throws, and the list returned
    ''' stays empty.
    ''' </summary>
    Public Function getGridValues(ByVal url)

        FileOpen(2, url & "/results.txt", OpenMode.Output)
        Try
        Dim T = SECOPTgetAccuracy(url, 40, 10)

        Dim L As New List(Of Object)

        For Nmesh = 3 To 40
            For Nintg = 2 To 10
                Dim Value = ObjectiveFunction(url, Nmesh, Nintg, T)
                PrintLine(2, Nmesh & " " & Nintg & " " & Value(0) & " " & Value(1))
            Next
        Next
        Return L
        Finally
            FileClose(2)
        End Try

    End Function
    ''' <summary>
    ''' Sums relative errors against tarVal, components 0 to 2 into the first value and 3 to 5 into
    ''' the second. Target (1, 2, 4) against (1.1, 2, 3.6) gives 0.1 + 0 + 0.1 = 0.2. A zero target
    ''' component yields an infinite or NaN term instead of an exception.
    ''' </summary>
    Public Function ObjectiveFunction(ByVal url, ByVal Nmesh, ByVal Nintg, ByVal tarVal)
        Dim T = SECOPTgetAccuracy(url, Nmesh, Nintg)   'see the accuracy of each case
        Dim objLeft = Math.Abs((tarVal(0) - T(0)) / tarVal(0)) + Math.Abs((tarVal(1) - T(1)) / tarVal(1)) + Math.Abs((tarVal(2) - T(2)) / tarVal(2))
        Dim objRight = Math.Abs((tarVal(3) - T(3)) / tarVal(3)) + Math.Abs((tarVal(4) - T(4)) / tarVal(4)) + Math.Abs((tarVal(5) - T(5)) / tarVal(5))
        Dim objs = {objLeft, objRight}

        Return objs

    End Function
    Public Function SECOPTgetAccuracy(ByVal url, ByVal NMesh, ByVal Nintg)

    End Function
    ''' <summary>
    ''' Writes Tcl for an eigen analysis of three modes, with periods T = 2*pi/sqrt(lambda). Lambda
    ''' 100 gives about 0.628. The periods go one per line to OptimPierPeriod.txt, which
    ''' SECOPTgetvalueT reads. A static step follows, recording top-node displacements into the file
    ''' SECOPTgetvalueDisp reads.
    ''' </summary>
    Public Sub PierOPTcreateTcl(ByVal N, ByVal Fx, ByVal Fy)
        PrintLine(1, "set lambda [eigen  3];")
        PrintLine(1, "set T {}")
        PrintLine(1, "set pi 3.141593")
        PrintLine(1, "foreach lam $lambda {")
        PrintLine(1, "   lappend T [expr (2*$pi)/sqrt($lam)]")
        PrintLine(1, "}")

        PrintLine(1, "set period OptimPierPeriod.txt ")
        PrintLine(1, "set Periods [open $period w]")
        PrintLine(1, "foreach t $T {")
        PrintLine(1, "puts $Periods  $t")
        PrintLine(1, "}")
        PrintLine(1, "close $Periods")

        PrintLine(1, "recorder Node -file OptimPierDisp.out -time -node " & Nodes(0).id & " -dof 1 2 3 disp")
        ' The Constant pattern keeps the load factor at 1, so the single step with a zero
        ' LoadControl increment still applies Fx, Fy and N in full at the top node.
        PrintLine(1, "pattern Plain 1 Constant {")
        PrintLine(1, "load " & Nodes(0).id & " " & Fx & " " & Fy & " " & N & " 0.0 0.0 0.0 ")
        PrintLine(1, "}")
        PrintLine(1, "integrator LoadControl 0 1 0 0")
        PrintLine(1, "system SparseGeneral -piv")
        PrintLine(1, "test EnergyIncr  1.0e-9 10")
        PrintLine(1, "numberer Plain")
        PrintLine(1, "constraints Transformation")
        PrintLine(1, "algorithm Newton")
        PrintLine(1, "analysis Static")
        PrintLine(1, "analyze 1")
    End Sub
    ''' <summary>
    ''' Takes the first token of each of the first three lines. If the file has fewer than three
    ''' lines, ReadLine returns Nothing and the Split call throws.
    ''' </summary>
    Public Function SECOPTgetvalueT(ByVal url)
        Dim filepath As String = url + "/OptimPierPeriod.txt"
        Dim sr As StreamReader = New StreamReader(filepath)
        Dim line() As String
        Dim L As New List(Of Double)
        For i = 1 To 3

            line = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            L.Add(line(0))

        Next
        sr.Close()
        Return {L(0), L(1), L(2)}
    End Function
    ''' <summary>
    ''' The first token of the line is the recorder time. Tokens 1 to 3 are dof 1 to 3, returned as
    ''' strings.
    ''' </summary>
    Public Function SECOPTgetvalueDisp(ByVal url)
        Dim filepath As String = url + "/OptimPierDisp.out"
        Dim sr As StreamReader = New StreamReader(filepath)
        Dim line() As String
        line = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        sr.Close()
        Return {line(1), line(2), line(3)}
    End Function
    ''' <summary>
    ''' Writes the block in the order load reads it: header, length, connection, section,
    ''' foundation.
    ''' </summary>
    Public Sub save()
        PrintLine(1, "Pier" & id & ":")
        PrintLine(1, "PierLength " & Length)
        If MonolithicConnection Then
            PrintLine(1, "PierDeckConnection monolithic")
        Else
            pierDeckConnection.save()
        End If
        ' One section is written as Prism with no range, so load rebuilds its span as -Length to
        ' 0.
        If SectionEvolution.sectionIds.Count = 1 Then
            PrintLine(1, "Prism " & SectionEvolution.sectionIds(0))
        Else
            PrintLine(1, "NonPrism{")
            For i = 0 To SectionEvolution.sectionIds.Count - 1
                PrintLine(1, SectionEvolution.sectionIds(i) & " " & SectionEvolution.Li(i) & " " & SectionEvolution.Lf(i))
            Next
            PrintLine(1, "}")
        End If

        If fixedFoundation Then
            PrintLine(1, "foundation Fixed")
        Else
            PrintLine(1, "foundation Surface " & foundationFile)
        End If
    End Sub
    ''' <summary>
    ''' Expects sr to sit on the "Pier{id}:" header, which the first ReadLine discards. Numeric
    ''' tokens are converted to numbers implicitly.
    ''' </summary>
    Public Sub load(sr, url)
        Dim line() As String

        line = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        line = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        Length = line(1)

        line = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        If line(1) = "monolithic" Then
            MonolithicConnection = True
        Else
            ' The connection receives only this one tokenised line, so what its save writes must
            ' fit on a single line for the block to load back.
            MonolithicConnection = False
            pierDeckConnection = New ContineousPierToDeckConnection
            pierDeckConnection.load(line, startpoint.rz)
        End If


        line = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        Dim Li As New List(Of Double)
        Dim Lf As New List(Of Double)
        Dim ids As New List(Of Integer)
        If line(0) = "Prism" Then
            ids.Add(line(1))
            ' Uses a range relative to the top: for Length 12 the span is -12 to 0, and the length
            ' passed on is |0 - (-12)| = 12.
            Li.Add(-Length)
            Lf.Add(0)
            Dim SectionEvolution As New PierSectionEvolution(ids, Li, Lf)
            modifyPierProperties(SectionEvolution, Math.Abs(Lf(0) - Li(0)))
        ElseIf line(0) = "NonPrism{" Then
            ' Lines of the form "id Li Lf" are read until "}". The pier length keeps the saved
            ' PierLength value.
            While line(0) <> "}"
                line = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                If line(0) = "}" Then
                    Exit While
                Else
                    ids.Add(line(0))
                    Li.Add(line(1))
                    Lf.Add(line(2))
                End If
            End While
            Dim SectionEvolution = New PierSectionEvolution(ids, Li, Lf)
            modifyPierProperties(SectionEvolution, Length)
        End If

        line = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        ' Any word other than Fixed or Surface leaves fixedFoundation and foundation unchanged.
        If line(1) = "Fixed" Then
            fixedFoundation = True
        ElseIf line(1) = "Surface" Then

            fixedFoundation = False
            foundation = New surfaceFoundation
            ' Only token 2 is kept, so a foundation file name containing spaces or tabs would be
            ' cut short.
            foundationFile = line(2)
            Dim foundaitonurl = Directory.GetParent(url).FullName + "/" + line(2)
            foundation.load(foundaitonurl)

        End If
    End Sub

End Class
