''' <summary>
''' Models a straight cap beam between two end nodes, both as a drawable solid and as a chain of
''' fiber elements for a finite element model. The constructor and each section change rebuild
''' eleven evenly spaced draw points, which draw turns into a 3D mesh and wire outline. For
''' analysis, export runs generateNodes before generateElementsFiberModel, because elements are
''' built from consecutive entries of FEM_Nodes. Node and element ids come from counters passed
''' ByRef, so the caller's counters advance past every id used here. All text output goes to file
''' number 1, which must already be open.
''' </summary>
Public Class CapBeam
    Public startingNode As NodeLORNETIA
    Public FinalNode As NodeLORNETIA
    ''' <summary>
    ''' Filled by generateDrawPoints and read only by draw; ids run 0 to 10.
    ''' </summary>
    Public DRAW_Nodes As New List(Of NodeLORNETIA)
    ''' <summary>
    ''' Empty until generateNodes runs; the element, export and interface methods all read this
    ''' list.
    ''' </summary>
    Public FEM_Nodes As New List(Of NodeLORNETIA)
    Public FEM_Elements As New List(Of Object)
    Public SectionEvolution As New PierSectionEvolution

    Sub New(ByRef nodei As NodeLORNETIA, ByRef nodej As NodeLORNETIA)
        startingNode = nodei
        FinalNode = nodej

        generateDrawPoints()
    End Sub

    Sub generateDrawPoints()
        DRAW_Nodes.Clear()
        Dim xx As Double
        Dim yy As Double
        Dim zz As Double
        ' Steps 0 to 10 give eleven points at tenths of the span, e.g. start x=0 and end x=20 give
        ' x=0,2,4,...,20.
        For i = 0 To 10 Step 1
            xx = startingNode.x + i * (-startingNode.x + FinalNode.x) / 10
            yy = startingNode.y + i * (-startingNode.y + FinalNode.y) / 10
            zz = startingNode.z + i * (-startingNode.z + FinalNode.z) / 10
            DRAW_Nodes.Add(New NodeLORNETIA(i, xx, yy, zz, 0, 0, 0, 0))
        Next
    End Sub
    ''' <summary>
    ''' Replaces any existing evolution with one section covering the whole beam, from 0 to the
    ''' end-to-end distance given by BRAISnodeDistance.
    ''' </summary>
    Sub modifySection(ByVal section As Integer)
        SectionEvolution.clear()
        SectionEvolution.sectionIds.Add(section)
        SectionEvolution.Li.Add(0)
        SectionEvolution.Lf.Add(BRAISnodeDistance(startingNode, FinalNode))

        generateDrawPoints()
    End Sub
    Sub modifyProperties(ByVal sectionevolution As PierSectionEvolution)
        Me.SectionEvolution = sectionevolution
        generateDrawPoints()
    End Sub

    ''' <summary>
    ''' The copy's end nodes carry only coordinates, with id 0 and zeros elsewhere. FEM nodes and
    ''' elements are not copied, and its draw points are rebuilt by the constructor.
    ''' </summary>
    Function copyMe()
        Dim ni As New NodeLORNETIA(0, startingNode.x, startingNode.y, startingNode.z, 0, 0, 0, 0)
        Dim nj As New NodeLORNETIA(0, FinalNode.x, FinalNode.y, FinalNode.z, 0, 0, 0, 0)

        Dim newbeam As New CapBeam(ni, nj)
        newbeam.SectionEvolution = SectionEvolution.CopyMe

        Return newbeam

    End Function
    ''' <summary>
    ''' Returns a new list holding the same node entries, so callers can add or remove items without
    ''' changing FEM_Nodes. The list is empty before generateNodes.
    ''' </summary>
    Function InterfaceNodes()
        Dim nodes As New List(Of NodeLORNETIA)
        For i = 0 To FEM_Nodes.Count - 1 Step 1
            nodes.Add(FEM_Nodes(i))
        Next

        Return nodes
    End Function

    ''' <summary>
    ''' Ids are assigned after sorting, so they follow position along the beam. E.g. with nodeid=10
    ''' and four nodes, ids become 10 to 13 and the caller's nodeid ends at 14.
    ''' </summary>
    Sub generateNodes(ByRef xc As Double, ByRef yc As Double, ByRef zc As Double, ByRef nodeid As Integer, ByRef additionalnodes As List(Of NodeLORNETIA))
        FEM_Nodes.Clear()
        FEM_Nodes.Add(New NodeLORNETIA(0, xc + startingNode.x, yc + startingNode.y, zc + startingNode.z, 0, 0, 0, 0))
        FEM_Nodes.Add(New NodeLORNETIA(0, xc + FinalNode.x, yc + FinalNode.y, zc + FinalNode.z, 0, 0, 0, 0))
        ' Extra nodes are taken at their own coordinates without the xc, yc, zc offset.
        ' AddNodeNonDiplicate decides whether each one is added.
        For i = 0 To additionalnodes.Count - 1 Step 1
            AddNodeNonDiplicate(additionalnodes(i).x, additionalnodes(i).y, additionalnodes(i).z, FEM_Nodes)
        Next

        ' Sorting by distance from the shifted start node makes neighbouring list entries
        ' neighbours along the beam, which the element loop relies on.
        SortBydistanceWithId(xc + startingNode.x, yc + startingNode.y, zc + startingNode.z, FEM_Nodes)

        For i = 0 To FEM_Nodes.Count - 1 Step 1
            FEM_Nodes(i).id = nodeid
            nodeid += 1
        Next
    End Sub

    ''' <summary>
    ''' Builds one element per consecutive node pair, so n nodes give n-1 elements and fewer than
    ''' two nodes give none. Eleid advances for the caller.
    ''' </summary>
    Sub generateElementsFiberModel(ByRef Eleid As Integer)
        FEM_Elements.Clear()
        Dim newfiber As FiberElement
        Dim newsection As Object
        Dim Lele As Double
        For i = 0 To FEM_Nodes.Count - 2 Step 1
            ' The section is looked up at the z of the pair's first node.
            newsection = SectionEvolution.getSectionAt(FEM_Nodes(i).z)
            ' Straight-line length of the pair, e.g. nodes (0,0,0) and (3,4,0) give 5.
            Lele = Math.Sqrt(Math.Pow(FEM_Nodes(i).x - FEM_Nodes(i + 1).x, 2) + Math.Pow(FEM_Nodes(i).y - FEM_Nodes(i + 1).y, 2) + Math.Pow(FEM_Nodes(i).z - FEM_Nodes(i + 1).z, 2))
            newfiber = New FiberElement(Eleid, FEM_Nodes(i), FEM_Nodes(i + 1), Lele, newsection.sectionid, 4, 0.0, 0.0, 1.0, newsection.getMass)
            FEM_Elements.Add(newfiber)
            Eleid += 1
        Next
    End Sub


    Sub exportElements()
        For i = 0 To FEM_Elements.Count - 1 Step 1
            FEM_Elements(i).record()
        Next
    End Sub
    Sub exportNodes()
        For i = 0 To FEM_Nodes.Count - 1 Step 1
            FEM_Nodes(i).record()
        Next
    End Sub

    ''' <summary>
    ''' Only the section at position 0 is written, so elements must not refer to other sections
    ''' unless those are written elsewhere.
    ''' </summary>
    Sub export(ByRef xc As Double, ByRef yc As Double, ByRef zc As Double, ByRef nodeid As Integer, ByRef elementid As Integer, ByRef sectionid As Integer, ByRef materialid As Integer, ByRef additionalNodes As List(Of NodeLORNETIA))
        PrintLine(1, " ")
        generateNodes(xc, yc, zc, nodeid, additionalNodes)
        PrintLine(1, "######## Cap beam section ########")
        SectionEvolution.getSectionAt(0).GenerateSection(sectionid, materialid)
        PrintLine(1, "######## Cap beam nodes ########")
        exportNodes()
        generateElementsFiberModel(elementid)
        PrintLine(1, "######## Cap beam elements ########")
        exportElements()
    End Sub

    ''' <summary>
    ''' Acts only on elements already built by export; before that the list is empty and nothing is
    ''' written.
    ''' </summary>
    Sub exportGravityLoad(ByVal q As Double)
        For i = 0 To FEM_Elements.Count - 1 Step 1
            FEM_Elements(i).recordGravityLoad(q, 2)
        Next
    End Sub

    Sub exportDisplacementRecorders(ByVal analysisID As Object)
    End Sub

    Sub ImportDisplacementRecorders(ByVal url As Object, ByVal analysisid As Object, ByVal timestep As Object)
        ImportDisplacementRecordersPier(url, analysisid, timestep)
    End Sub

    Sub ImportDisplacementRecordersPier(ByVal url As Object, ByVal analysisID As Object, ByVal timestep As Object)
    End Sub


    Sub exportModalRecorders(ByVal modeid As Object)
    End Sub

    Sub ImportModalRecorders(ByVal url As Object, ByVal modeid As Object)
        importModalRecordersBents(url, modeid)
    End Sub

    Sub importModalRecordersBents(ByVal url As Object, ByVal modeid As Object)
    End Sub

    ''' <summary>
    ''' Sweeps the section at position 0 along the draw points, placing one ring of section vertices
    ''' at each point. The rings are shifted by xm, ym, zm and lowered by ho, and side faces join
    ''' each ring to the one before.
    ''' </summary>
    Sub draw(ByVal ho As Double, ByVal camera As Object, ByVal xm As Double, ByVal ym As Double, ByVal zm As Double)

        Dim drawing As New GraphicsObjectInt
        Dim numberv As Integer = DRAW_Nodes.Count
        Dim newsection As Object = SectionEvolution.getSectionAt(0)
        newsection.adjustNumVertexes()

        ' Each ring holds numVertex floats, and its face indices are followed by side indices for
        ' each of the numberv-1 gaps between rings.
        Dim Sectionvertices(numberv * newsection.numVertex - 1) As Single
        Dim Wirevertices(numberv * newsection.numVertex - 1) As Single

        Dim Sectioncolors(numberv * newsection.numVertex - 1) As Single
        Dim Sectionindices(numberv * newsection.numIndices + (numberv - 1) * newsection.numSideNdices - 1) As Integer

        Dim Wirecolors(numberv * newsection.numVertex - 1) As Single
        Dim Wireindices(numberv * newsection.numWireIndices + (numberv - 1) * newsection.numWireSideIndices - 1) As Integer


        ' The first ring is given False and start index 0, since it has no earlier ring to join.
        Dim partstorage As SectionGraphicsStorage = newsection.DrawSection3D(xm + DRAW_Nodes(0).x, ym + DRAW_Nodes(0).y, zm + DRAW_Nodes(0).z - ho, 0, False, Math.PI / 2, 0, startingNode.Rz, 0)
        drawing.renderingStyle = partstorage.renderingstyle
        Dim aa As Integer
        Dim bb As Integer
        Dim cc As Integer
        Dim dd As Integer
        ' aa and bb advance together, keeping colors aligned with vertices.
        For i = 0 To partstorage.Sectionvertices.Count - 1 Step 1
            Sectionvertices(aa) = partstorage.Sectionvertices(i)
            Wirevertices(aa) = partstorage.Wirevertices(i)
            aa += 1
            Sectioncolors(bb) = partstorage.Sectioncolors(i)
            bb += 1

        Next
        For i = 0 To partstorage.Sectionindices.Count - 1 Step 1
            Sectionindices(cc) = partstorage.Sectionindices(i)
            cc += 1
        Next


        For i = 0 To partstorage.Wireindices.Count - 1 Step 1
            Wireindices(dd) = partstorage.Wireindices(i)
            dd += 1
        Next

        For i = 1 To DRAW_Nodes.Count - 1 Step 1
            ' The start index is the ring's first vertex number, since each vertex uses three
            ' floats. E.g. numVertex=24 gives 8 vertices per ring, so ring 2 starts at 16.
            partstorage = newsection.DrawSection3D(xm + DRAW_Nodes(i).x, ym + DRAW_Nodes(i).y, zm + DRAW_Nodes(i).z - ho, newsection.numVertex / 3 + (newsection.numVertex / 3) * (i - 1), True, Math.PI / 2, 0, startingNode.Rz, 0)
            For j = 0 To partstorage.Sectionvertices.Count - 1 Step 1
                Sectionvertices(aa) = partstorage.Sectionvertices(j)
                Wirevertices(aa) = partstorage.Wirevertices(j)
                aa += 1

                Sectioncolors(bb) = partstorage.Sectioncolors(j)
                bb += 1

            Next
            For j = 0 To partstorage.Sectionindices.Count - 1 Step 1
                Sectionindices(cc) = partstorage.Sectionindices(j)
                cc += 1
            Next
            For j = 0 To partstorage.SideIndices.Count - 1 Step 1
                Sectionindices(cc) = partstorage.SideIndices(j)
                cc += 1
            Next


            ' The wire outline is drawn only for the first and last ring; middle rings contribute
            ' only the side lines that link them.
            If i = numberv - 1 Then
                For j = 0 To partstorage.Wireindices.Count - 1 Step 1
                    Wireindices(dd) = partstorage.Wireindices(j)
                    dd += 1
                Next
            End If
            For j = 0 To partstorage.WireSideIndices.Count - 1 Step 1
                Wireindices(dd) = partstorage.WireSideIndices(j)
                dd += 1
            Next
        Next

        drawing.vertices = Sectionvertices
        drawing.colors = Sectioncolors
        drawing.indices = Sectionindices
        drawing.Wirecolors = Wirecolors
        drawing.Wireindices = Wireindices
        drawing.drawGraphics()
        drawing.drawWire(camera)
    End Sub

    Sub drawDeformed(ByVal ho As Object, ByVal scale As Object, ByVal camera As Object)
    End Sub

    ''' <summary>
    ''' Gives True whenever a section evolution object is set.
    ''' </summary>
    Function BoleanDraw()
        Dim bo As Boolean
        If IsNothing(SectionEvolution) = True Then
            bo = False
        Else
            bo = True
        End If
        Return bo
    End Function
End Class
