''' <summary>
''' Describes the construction pieces of a 3D pile-foundation model, and moves each one through
''' meshing, export, result import and drawing. FEfoundation3D uses simType to route every call
''' either to a shell slab with beam piles or to extruded volume bodies. FEanchor3D wraps a cable
''' element held in AnchorElement, which must be set before its record, import or drawing members
''' run. Each stage has its own stress file. Rows from that file fill the element's two end forces
''' in N, and MNQplot turns those forces into a diagram offset along a transverse axis. Each
''' updateGraphics_* member builds the objects that the matching renderGraphics_* member draws, so
''' update must run first.
''' </summary>
Public Class FEspring6DOFuniaxial3Dfixed
    'spring accommodating 6 degrees of freedom defined by 6 uniaxial materials
    Public eleid As Integer
    Public nodei As FEnode3D            'main node
    Public uniaxialmats As Integer()    'six ids of uniaxial materials corresponding to six degrees of freedom (ux,uy,uz, rx,ry,rz)
    Public dir1(2) As Double  'direction of uniaxial material ux
    Public dir2(2) As Double  'direction of uniaxial material uy
    Public dir3(2) As Double  'direction of uniaxial material uz
    Public Fres(5) As Double
    Sub New(ByRef eleid As Integer, ByRef nodei As FEnode3D, ByRef uniaxialmats As Integer())
        Me.eleid = eleid
        Me.nodei = nodei
        Me.uniaxialmats = uniaxialmats
    End Sub
    Public Sub record(ByRef outputfile As IO.StreamWriter)
        ' Writes one line with the node id and the six material ids, in the order ux, uy, uz, rx,
        ' ry, rz, so uniaxialmats must hold at least six entries.
        outputfile.WriteLine("UniaxialSpring6Dofs3Dfixed " & nodei.id & " " & uniaxialmats(0) & " " & uniaxialmats(1) & " " & uniaxialmats(2) & " " & uniaxialmats(3) & " " & uniaxialmats(4) & " " & uniaxialmats(5))
    End Sub
End Class
Public Class FEtruss3D
    Public eleid As Integer
    Public nodei As FEnode3D
    Public nodej As FEnode3D
    Public A As Double
    Public E As Double
    Public hasTension As Boolean = False 'assign true if the element experiences tension
    Public N(1) As Double 'internal forces
    Sub New(ByRef eleid As Integer, ByRef nodei As FEnode3D, ByRef nodej As FEnode3D, ByRef A As Double, ByRef E As Double)
        Me.eleid = eleid
        Me.nodei = nodei
        Me.nodej = nodej
        Me.A = A
        Me.E = E
    End Sub
    ''' <summary>
    ''' Doubles are joined into the text by string concatenation. E is written before A, the reverse
    ''' of the constructor's argument order.
    ''' </summary>
    Public Sub record(ByRef outputfile As IO.StreamWriter)
        ' A trailing " True" token is added only when hasTension is set.
        If hasTension Then
            outputfile.WriteLine("Truss3D " & nodei.id & " " & nodej.id & " " & E & " " & A & " True")
        Else
            outputfile.WriteLine("Truss3D " & nodei.id & " " & nodej.id & " " & E & " " & A)
        End If
    End Sub
    ''' <summary>
    ''' Fills v1 and v2 with the value at node i and node j for one result type. Index 0 gives the
    ''' axial force. Indexes 1 to 5 give zero, because a truss carries no other section force.
    ''' Indexes 6 to 11 give the end nodes' translations and rotations. Any other index leaves the
    ''' caller's ByRef values untouched.
    ''' </summary>
    Public Sub getValue(ByRef v1 As Double, ByRef v2 As Double, ByRef resIndex As Integer)
        If resIndex = 0 Then
            v1 = N(0)
            v2 = N(1)
        ElseIf resIndex = 1 Then
            v1 = 0
            v2 = 0
        ElseIf resIndex = 2 Then
            v1 = 0
            v2 = 0
        ElseIf resIndex = 3 Then
            v1 = 0
            v2 = 0
        ElseIf resIndex = 4 Then
            v1 = 0
            v2 = 0
        ElseIf resIndex = 5 Then
            v1 = 0
            v2 = 0
        ElseIf resIndex = 6 Then
            v1 = nodei.ux
            v2 = nodej.ux
        ElseIf resIndex = 7 Then
            v1 = nodei.uy
            v2 = nodej.uy
        ElseIf resIndex = 8 Then
            v1 = nodei.uz
            v2 = nodej.uz
        ElseIf resIndex = 9 Then
            v1 = nodei.rx
            v2 = nodej.rx
        ElseIf resIndex = 10 Then
            v1 = nodei.ry
            v2 = nodej.ry
        ElseIf resIndex = 11 Then
            v1 = nodei.rz
            v2 = nodej.rz
        End If
    End Sub
    ''' <summary>
    ''' Builds a filled force diagram along the member. The baseline runs between the offset end
    ''' points. Each diagram edge point moves from its baseline end by value × scale along n2. For
    ''' example, v1=2 with scale=0.5 gives a 1.0 offset at end i. Of the three axis arrays, only n2
    ''' is used.
    ''' </summary>
    Public Function MNQplot(ByRef v1 As Double, ByRef v2 As Double, off1() As Double, off2() As Double, ByRef scale As Double, ByRef resIndex As Integer, ByRef n1() As Double, ByRef n2() As Double, ByRef n3() As Double, ByRef color1 As Color, ByRef color2 As Color) As GraphicsObjectInt
        Dim graphicObject As New GraphicsObjectInt

        Dim pointi() As Double = {nodei.x + off1(0), nodei.y + off1(1), nodei.z + off1(2)}
        Dim pointj() As Double = {nodej.x + off2(0), nodej.y + off2(1), nodej.z + off2(2)}

        Dim transverseAxis() As Double = n2

        Dim pointi1() As Double = {nodei.x + off1(0) + v1 * scale * transverseAxis(0), nodei.y + off1(1) + v1 * scale * transverseAxis(1), nodei.z + off1(2) + v1 * scale * transverseAxis(2)}
        Dim pointj1() As Double = {nodej.x + off2(0) + v2 * scale * transverseAxis(0), nodej.y + off2(1) + v2 * scale * transverseAxis(1), nodej.z + off2(2) + v2 * scale * transverseAxis(2)}

        ' Math.Sign returns 0 for zero, so two zero values count as the same sign and draw a flat
        ' diagram. One zero and one nonzero value take the crossing branch.
        If Math.Sign(v1) = Math.Sign(v2) Then
            graphicObject.CreateMNQ(pointi, pointj, pointi1, pointj1, color1, color2)
        Else 'we assume that sign(v1)= -sign(v2)
            ' Gives the fraction along i→j where a linear diagram crosses zero. For v1=3 and
            ' v2=-1, alpha=3/4=0.75, so the crossing point lies three quarters of the way toward
            ' j. This branch is reached only when at least one value is nonzero, so the
            ' denominator is never zero here.
            Dim alpha As Double = Math.Abs(v1) / (Math.Abs(v1) + Math.Abs(v2))
            Dim intermediatePoint() As Double = {pointi(0) + alpha * (pointj(0) - pointi(0)), pointi(1) + alpha * (pointj(1) - pointi(1)), pointi(2) + alpha * (pointj(2) - pointi(2))}
            graphicObject.CreateMNQCross(pointi, pointj, intermediatePoint, pointi1, pointj1, color1, color2)
        End If

        Return graphicObject
    End Function
End Class
Public Class FEanchor3D
    Public Tag As String
    ''' <summary>
    ''' One flag per construction stage. This array also sets the length of IsPrestressed.
    ''' </summary>
    Public isActive() As Boolean
    Public x1, y1, z1, x2, y2, z2 As Double
    Public l1(2) As Double
    Public l2(2) As Double
    Public l3(2) As Double
    Public IsPrestressed() As Boolean
    Public PrestressFoce As Double
    Public N1, N2 As FEnode3D
    ''' <summary>
    ''' The cable element that carries this anchor's results and output. It is assigned from outside
    ''' this class.
    ''' </summary>
    Public AnchorElement As FEcable3D
    Public E, A As Double
    Public tag1, tag2 As String

    Sub New(ByRef tag As String, ByRef contag1 As String, ByRef contag2 As String, ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double, ByRef isActive() As Boolean)
        Me.Tag = tag
        ' Arrays are reference types, so the caller's stage array is shared with this object, not
        ' copied.
        Me.isActive = isActive
        Me.x1 = x1
        Me.y1 = y1
        Me.z1 = z1
        Me.x2 = x2
        Me.y2 = y2
        Me.z2 = z2
        Me.tag1 = contag1
        Me.tag2 = contag2
        ReDim IsPrestressed(Me.isActive.GetUpperBound(0))
        ' Computes the axes once, from the endpoint coordinates. If the endpoints are changed
        ' later, this must be called again.
        calcLocalCoordinates()
    End Sub
    Sub calcLocalCoordinates()
        ' When the two endpoints coincide, L is zero, and the direction components become NaN
        ' instead of raising an error.
        Dim L As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2 + (z2 - z1) ^ 2)
        l1 = {(x2 - x1) / L, (y2 - y1) / L, (z2 - z1) / L}
        Dim v1() As Double = {0, 0, 1}
        ' Global z parallel to the anchor would project to a zero l2, so -x is used instead. The
        ' test is exact, so only a perfectly vertical anchor switches. A nearly vertical one still
        ' gives a short, nonzero projection.
        If l1(0) = 0 And l1(1) = 0 And (l1(2) = 1 Or l1(2) = -1) Then
            v1 = {-1, 0, 0}
        End If
        ' l2 is v1 minus its projection on l1, normalized to unit length. For l1=(0.707,0,0.707)
        ' this gives l2=(-0.707,0,0.707). l3 is then also of unit length, and since l2 serves as
        ' the transverse axis of the force diagram, the drawn offset does not depend on inclination.
        l2(0) = v1(0) - l1(0) * dotproduct3D(v1, l1)
        l2(1) = v1(1) - l1(1) * dotproduct3D(v1, l1)
        l2(2) = v1(2) - l1(2) * dotproduct3D(v1, l1)
        Dim L2len As Double = Math.Sqrt(l2(0) ^ 2 + l2(1) ^ 2 + l2(2) ^ 2)
        l2 = {l2(0) / L2len, l2(1) / L2len, l2(2) / L2len}
        l3 = crossproduct3D(l2, l1)
    End Sub
    ''' <summary>
    ''' Stores the force, and marks only the first stage in which the anchor is active. For example,
    ''' isActive={False,True,True} sets only IsPrestressed(1). If no stage is active, nothing is
    ''' marked.
    ''' </summary>
    Sub AddPrestressAtInstallation(ByRef PrestressFoce As Double)
        Me.PrestressFoce = PrestressFoce
        For stg = 0 To isActive.GetUpperBound(0)
            If isActive(stg) Then
                IsPrestressed(stg) = True
                Exit For
            End If
        Next
    End Sub
    Public Sub modifyProperties(ByRef E As Double, ByRef A As Double)
        Me.E = E
        Me.A = A
    End Sub
    ''' <summary>
    ''' Registers both endpoints as mesh points and sets the two inclusion flags on each, so the
    ''' anchor ends are present as nodes for the cable element.
    ''' </summary>
    Friend Sub addMesh(ByRef mesh3d As Gmsh3D)
        Dim IDpoint1 As Integer = mesh3d.addgetPointInVolume(x1, y1, z1)
        mesh3d.points(IDpoint1).addInSurfaces = True
        mesh3d.points(IDpoint1).addInLines = True
        Dim IDpoint2 As Integer = mesh3d.addgetPointInVolume(x2, y2, z2)
        mesh3d.points(IDpoint2).addInSurfaces = True
        mesh3d.points(IDpoint2).addInLines = True
    End Sub
    Public Sub record(ByRef outputfile As IO.StreamWriter)
        'Do not record anchors! These are only pre-stress elements
    End Sub
    Public Sub recordInterfaces(ByRef outputfile As IO.StreamWriter)
        ' Output goes through the wrapped cable element, so AnchorElement must exist by the time
        ' interfaces are written.
        AnchorElement.record(outputfile)
    End Sub
    Public Sub recordStage(ByRef outputfile As IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        ' VB's Or evaluates both sides, so isActive(stg) is read even when disablestruct is True.
        ' stg must therefore be a valid stage index in every case.
        If disablestruct = True Or Not isActive(stg) Then
            outputfile.WriteLine("EleDeactivate " & AnchorElement.eleid)
        Else
            ' A prestress line is written only for the stage chosen by AddPrestressAtInstallation.
            ' Later active stages write nothing for this anchor.
            If IsPrestressed(stg) Then
                outputfile.WriteLine("DefinePrestress " & AnchorElement.eleid & " " & PrestressFoce)
            End If
        End If
    End Sub
    Dim graphicObjects3D As GraphicsObjectInt
    ''' <summary>
    ''' Each update replaces graphicObjects3D with a new object, so calling the matching render
    ''' method before any update would find no object.
    ''' </summary>
    Public Sub updateGraphics_Pre()
        graphicObjects3D = New GraphicsObjectInt
        graphicObjects3D.createPolyLine({x1, x2}, {y1, y2}, {z1, z2}, Color.Black)
    End Sub
    Public Sub renderGraphics_Pre()
        graphicObjects3D.drawWire()
    End Sub
    Public Sub updateGraphics_Mesh()
        graphicObjects3D = New GraphicsObjectInt
        graphicObjects3D.createPolyLine({x1, x2}, {y1, y2}, {z1, z2}, Color.Black)
    End Sub
    Public Sub renderGraphics_Mesh()
        graphicObjects3D.drawWire()
    End Sub
    ''' <summary>
    ''' Draws the anchor line, then rebuilds the force diagram for the requested result.
    ''' </summary>
    Public Sub updateGraphics_Post(ByRef beamResults As EulerBeamResults3D, ByRef resultIndex As Integer)
        graphicObjects3D = New GraphicsObjectInt
        graphicObjects3D.createPolyLine({x1, x2}, {y1, y2}, {z1, z2}, Color.Black)
        updateGraphics_PostMNQ(beamResults, resultIndex)
    End Sub
    Dim graphicObjects3DMNQ As New List(Of GraphicsObjectInt)
    Sub updateGraphics_PostMNQ(ByRef beamResults As EulerBeamResults3D, ByRef resultIndex As Integer)
        ' Cleared first so that diagrams from an earlier result selection or stage do not pile up.
        graphicObjects3DMNQ.Clear()
        ' Only result index 0, the axial force, produces a diagram. Other indexes leave just the
        ' plain line.
        If resultIndex = 0 Then
            ' Scale is getLmnq divided by the largest absolute value of this result in the model,
            ' so the largest force is drawn at length getLmnq. For example, with getLmnq=2 and a
            ' maximum of 500, N=250 is drawn 1.0 long. Both offsets are zero, and l2 is the
            ' transverse axis. Each end's colour follows its own force value.
            graphicObjects3DMNQ.Add(AnchorElement.MNQplot(AnchorElement.N(0), AnchorElement.N(1), {0, 0, 0}, {0, 0, 0}, MOD_3D_Project.Project3D.FEM3D_modelproperties.getLmnq / beamResults.getMaxAbsValue(resultIndex), resultIndex, l1, l2, l3, beamResults.getColor(AnchorElement.N(0), resultIndex), beamResults.getColor(AnchorElement.N(1), resultIndex)))

        End If
    End Sub
    Public Sub renderGraphics_Post()
        graphicObjects3D.drawWire()
        For i = 0 To graphicObjects3DMNQ.Count - 1
            graphicObjects3DMNQ(i).drawWire()
            graphicObjects3DMNQ(i).drawGraphicsOpacity(0.5)
        Next
    End Sub
    Public Sub Import(ByRef stg As Integer)
        ImportStress(stg)
    End Sub
    Public Sub Import(ByRef stresses(,) As Double, ByRef stg As Integer)
        ' Rows are indexed eleid-1, so element ids are taken as starting at 1. Column 1 is negated
        ' into N(0), and column 2 is copied into N(1).
        AnchorElement.N(0) = -stresses(AnchorElement.eleid - 1, 1)
        AnchorElement.N(1) = stresses(AnchorElement.eleid - 1, 2)
    End Sub
    Public Sub ImportStress(ByRef stg As Integer)
        ' Each stage has its own file, numbered stg+1, so stage 0 reads OUTstress1.txt.
        Dim nodeResFile As String = FEMsolutionsDirectory & "FEM3D/results/OUTstress" & stg + 1 & ".txt"
        Dim rf As New IO.StreamReader(nodeResFile)

        'Note: Because each beam results file contains the results of all beams, then 
        'to avoid reading the entire file, we will skip the lines that we do not
        'need like this:
        Dim sLine As String
        ' Skips eleid-1 lines, so the next line read is this element's row, given one row per
        ' element in id order.
        For i = 1 To AnchorElement.eleid - 1
            sLine = rf.ReadLine()
        Next
        'The next line contains the results of the current beam of interest
        Dim line() As String
        ' Any failure while reading or parsing this row is ignored, and N keeps its earlier
        ' values. A missing file still raises an error when the reader is opened, above this
        ' block.
        Try
            line = rf.ReadLine().Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            AnchorElement.N(0) = -CDbl(line(1))
            AnchorElement.N(1) = CDbl(line(2))
        Catch ex As Exception

        End Try


        ' Closed outside the Try block, so the file is released even when parsing fails.
        rf.Close()
    End Sub
    Sub adjustMinMax(beamResults As EulerBeamResults3D)
        ' Only the axial force array holds real values. The other five result arrays are passed as
        ' new two-element arrays of zeros.
        beamResults.updatestressMinMax(AnchorElement.N, New Double(1) {}, New Double(1) {}, New Double(1) {}, New Double(1) {}, New Double(1) {})
    End Sub
    ''' <summary>
    ''' Declared without a return type, so the value comes back as Object. It is the force at end i
    ''' only.
    ''' </summary>
    Public Function getN()
        Return AnchorElement.N(0)
    End Function
End Class

Public Class FEfoundation3D
    Public tag As String
    ''' <summary>
    ''' Chooses which member set is used. The shell/beam mode uses slab and piles, the volume mode
    ''' uses VolumeSlab and VolumePiles, and every routing method below checks this value.
    ''' </summary>
    Public simType As Integer = 0 '0=shells and beams 1=extruded volumes
    Public Const simType_shell_beams As Integer = 0
    Public Const simType_volumes As Integer = 1
    Public slab As FEslab3D
    Public piles As New List(Of FEpile3D)
    Public VolumeSlab As FEgenericExtrudedVolume3D 'case slab==false
    Public VolumePiles As New List(Of FEgenericExtrudedVolume3D)
    ''' <summary>
    ''' Sets up the shell/beam mode. The volume fields are left empty.
    ''' </summary>
    Sub New(ByRef tag As String, ByRef slab As FEslab3D, ByVal pilesarefixed As Boolean)
        Me.tag = tag
        Me.simType = simType_shell_beams
        Me.slab = slab
    End Sub
    ''' <summary>
    ''' Sets up the volume mode. slab stays Nothing, so the shell branches must never run for this
    ''' object.
    ''' </summary>
    Sub New(ByRef tag As String, ByRef slab As FEgenericExtrudedVolume3D, ByVal pilesarefixed As Boolean)
        Me.tag = tag
        Me.simType = simType_volumes
        VolumeSlab = slab
    End Sub

    Public Sub AddPile(ByRef pile As FEpile3D)
        ' Adds only to the beam-pile list, which the volume-mode branches do not read.
        piles.Add(pile)
    End Sub
    Public Sub ConnectAllPilesToSlab(ByRef kx As Double, ByRef ky As Double, ByRef kz As Double, ByRef krx As Double, ByRef kry As Double, ByRef krz As Double)
        If simType = simType_shell_beams Then
            For i = 0 To piles.Count - 1
                ' Connects only the first segment of each pile to the slab, using all six
                ' stiffnesses.
                piles(i).pileSegments(0).addBeamToSlabConnection(slab.tag, 2, kx, ky, kz, krx, kry, krz)
            Next
        ElseIf simType = simType_volumes Then
            For i = 0 To VolumePiles.Count - 1
                ' In volume mode only the three translational stiffnesses are passed. krx, kry and
                ' krz have no effect here.
                VolumePiles(i).addVolumeToVolumeConnection(VolumeSlab.tag, 2, kx, ky, kz)
            Next
        End If
    End Sub
    Public Function calculateTop()
        ' Starts from a very low sentinel so that any real top replaces it. In shell/beam mode
        ' nothing is examined, so the sentinel is returned unchanged.
        Dim top As Double = -10000000
        If simType = simType_volumes Then
            top = Math.Max(top, VolumeSlab.calculateTop)
            For i = 0 To VolumePiles.Count - 1
                top = Math.Max(top, VolumePiles(i).calculateTop())
            Next
        End If
        Return top
    End Function
    Public Function hasTag(ByRef tag As String) As Boolean
        ' The foundation's own tag is checked first. Pile matches go through the pile's hasTag, so
        ' pile sub-parts can also match, while volume piles compare only their own tag.
        If Me.tag = tag Then Return True
        If simType = simType_shell_beams Then
            If slab.tag = tag Then Return True
            For i = 0 To piles.Count - 1
                If piles(i).hasTag(tag) Then Return True
            Next
        ElseIf simType = simType_volumes Then
            If VolumeSlab.tag = tag Then Return True
            For i = 0 To VolumePiles.Count - 1
                If VolumePiles(i).tag = tag Then Return True
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the first matching part as Object. The foundation's own tag is not tested here. When
    ''' nothing matches, a message box is shown and 0 is returned instead of an object.
    ''' </summary>
    Public Function getComponent(ByRef tag As String)
        If simType = simType_shell_beams Then
            If slab.tag = tag Then Return slab
            For i = 0 To piles.Count - 1
                If piles(i).hasTag(tag) Then Return piles(i).getComponent(tag)
            Next
        ElseIf simType = simType_volumes Then
            If VolumeSlab.tag = tag Then Return VolumeSlab
            For i = 0 To VolumePiles.Count - 1
                If VolumePiles(i).tag = tag Then Return VolumePiles(i)
            Next
        End If
        MsgBox("tag " & tag & " could not be found!")
        Return 0
    End Function
    Friend Sub addMesh(ByRef mesh3d As Gmsh3D)
        If simType = simType_shell_beams Then
            slab.addMesh(mesh3d)
            For i = 0 To piles.Count - 1
                piles(i).addMesh(mesh3d)
            Next
        ElseIf simType = simType_volumes Then
            VolumeSlab.AddMesh(mesh3d)
            For i = 0 To VolumePiles.Count - 1
                VolumePiles(i).AddMesh(mesh3d)
            Next
        End If
    End Sub
    ''' <summary>
    ''' The same ByRef node and element counters are handed to each part in turn, slab first and
    ''' then the piles in list order. Any numbering a part advances carries on into the next, so
    ''' changing this order changes the ids.
    ''' </summary>
    Friend Sub ConstructModel(ByRef mesh3d As Gmsh3D, ByRef nodes As List(Of FEnode3D), ByRef NodeId As Integer, ByRef EleId As Integer, ByRef geotol As Double)
        If simType = simType_shell_beams Then
            slab.ConstructModel(mesh3d, nodes, NodeId, EleId, geotol)
            For i = 0 To piles.Count - 1
                piles(i).ConstructModel(mesh3d, nodes, NodeId, EleId, geotol)
            Next
        ElseIf simType = simType_volumes Then
            VolumeSlab.ConstructModel(mesh3d, nodes, NodeId, EleId, geotol)
            For i = 0 To VolumePiles.Count - 1
                VolumePiles(i).ConstructModel(mesh3d, nodes, NodeId, EleId, geotol)
            Next
        End If
    End Sub
    ''' <summary>
    ''' The element counter is passed by reference through the slab and then each pile, so their
    ''' interface elements are numbered one after another.
    ''' </summary>
    Friend Sub ConstructInterfaces(ByRef System As systematicFEMmodel3D, ByRef eleid As Integer)
        If simType = simType_shell_beams Then
            slab.ConstructInterfaces(System, eleid)
            For i = 0 To piles.Count - 1
                piles(i).ConstructInterfaces(System, eleid)
            Next
        ElseIf simType = simType_volumes Then
            VolumeSlab.ConstructInterfaces(System, eleid)
            For i = 0 To VolumePiles.Count - 1
                VolumePiles(i).ConstructInterfaces(System, eleid)
            Next
        End If
    End Sub
    Friend Sub locateSoilInterface(ByRef system As systematicFEMmodel3D)
        If simType = simType_shell_beams Then
            slab.locateSoilInterface(system)
            For i = 0 To piles.Count - 1
                piles(i).locateSoilInterface(system)
            Next
        ElseIf simType = simType_volumes Then
            VolumeSlab.locateSoilInterface(system)
            For i = 0 To VolumePiles.Count - 1
                VolumePiles(i).locateSoilInterface(system)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Only the shell slab receives the stage count. Piles and volume bodies are not updated here.
    ''' </summary>
    Public Sub defineActivity(ByRef nstages As Integer)
        If simType = simType_shell_beams Then
            slab.defineActivity(nstages)

        End If
    End Sub
    Public Sub record(ByRef outputfile As IO.StreamWriter)
        If simType = simType_shell_beams Then
            slab.record(outputfile)
            For i = 0 To piles.Count - 1
                piles(i).record(outputfile)
            Next
        ElseIf simType = simType_volumes Then
            VolumeSlab.record(outputfile)
            For i = 0 To VolumePiles.Count - 1
                VolumePiles(i).record(outputfile)
            Next
        End If
    End Sub
    Public Sub recordStage(ByRef outputfile As IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        If simType = simType_shell_beams Then
            slab.recordStage(outputfile, stg, disablestruct)
            For i = 0 To piles.Count - 1
                piles(i).recordStage(outputfile, stg, disablestruct)
            Next
        ElseIf simType = simType_volumes Then
            VolumeSlab.recordStage(outputfile, stg, disablestruct)
            For i = 0 To VolumePiles.Count - 1
                VolumePiles(i).recordStage(outputfile, stg, disablestruct)
            Next
        End If
    End Sub
    Sub recordInterfaces(ByRef outputfile As System.IO.StreamWriter)
        If simType = simType_shell_beams Then
            slab.recordInterfaces(outputfile)
            For i = 0 To piles.Count - 1
                piles(i).recordInterfaces(outputfile)
            Next
        ElseIf simType = simType_volumes Then
            VolumeSlab.recordInterfaces(outputfile)
            For i = 0 To VolumePiles.Count - 1
                VolumePiles(i).recordInterfaces(outputfile)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Passes the same stress table and stage to every part. Each part picks its own rows.
    ''' </summary>
    Sub Import(ByRef stresses(,) As Double, ByRef stg As Integer)
        If simType = simType_shell_beams Then
            slab.Import(stresses, stg)
            For i = 0 To piles.Count - 1
                piles(i).Import(stresses, stg)
            Next
        ElseIf simType = simType_volumes Then
            VolumeSlab.Import(stresses, stg)
            For i = 0 To VolumePiles.Count - 1
                VolumePiles(i).Import(stresses, stg)
            Next
        End If
    End Sub
    Sub Import(ByRef stg As Integer)
        If simType = simType_shell_beams Then
            slab.Import(stg)
            For i = 0 To piles.Count - 1
                piles(i).Import(stg)
            Next
        ElseIf simType = simType_volumes Then
            VolumeSlab.Import(stg)
            For i = 0 To VolumePiles.Count - 1
                VolumePiles(i).Import(stg)
            Next

        End If
    End Sub
    ''' <summary>
    ''' Only shell/beam mode contributes to the result ranges. Volume bodies add nothing to the
    ''' shell or beam min/max values.
    ''' </summary>
    Sub adjustMinMaxShells(shellResultsCoordinator As shellResultsCoordinator)
        If simType = simType_shell_beams Then
            slab.adjustMinMax(shellResultsCoordinator)
        End If
    End Sub
    Public Sub adjustMinMaxbeams(ByRef beamResults As EulerBeamResults3D)
        If simType = simType_shell_beams Then
            For i = 0 To piles.Count - 1
                piles(i).adjustMinMax(beamResults)
            Next
        End If
    End Sub
    Sub updateGraphics_Pre()
        If simType = simType_shell_beams Then
            slab.updateGraphics_Pre()
            For i = 0 To piles.Count - 1
                piles(i).updateGraphics_Pre()
            Next
        ElseIf simType = simType_volumes Then
            VolumeSlab.updateGraphics(VolumeSlab.Mycolor)
            For i = 0 To VolumePiles.Count - 1
                VolumePiles(i).updateGraphics(VolumePiles(i).Mycolor)
            Next
        End If
    End Sub
    Sub renderGraphics_Pre()
        If simType = simType_shell_beams Then
            slab.renderGraphics_Pre()
            For i = 0 To piles.Count - 1
                piles(i).renderGraphics_Pre()
            Next
        ElseIf simType = simType_volumes Then
            VolumeSlab.renderGraphics()
            For i = 0 To VolumePiles.Count - 1
                VolumePiles(i).renderGraphics()
            Next
        End If
    End Sub
    ''' <summary>
    ''' stg and extrudeview are used only by the slab. Piles and volume bodies draw their mesh
    ''' without stage information.
    ''' </summary>
    Sub updateGraphics_Mesh(ByRef stg As Integer, ByRef extrudeview As Boolean)
        If simType = simType_shell_beams Then
            slab.updateGraphics_Mesh(stg, extrudeview)
            For i = 0 To piles.Count - 1
                piles(i).updateGraphics_Mesh()
            Next
        ElseIf simType = simType_volumes Then
            VolumeSlab.updateGraphics_Mesh()
            For i = 0 To VolumePiles.Count - 1
                VolumePiles(i).updateGraphics_Mesh()
            Next
        End If
    End Sub
    Sub renderGraphics_Mesh()
        If simType = simType_shell_beams Then
            slab.renderGraphics_Mesh()
            For i = 0 To piles.Count - 1
                piles(i).renderGraphics_Mesh()
            Next
        ElseIf simType = simType_volumes Then
            VolumeSlab.renderGraphics_Mesh()
            For i = 0 To VolumePiles.Count - 1
                VolumePiles(i).renderGraphics_Mesh()
            Next
        End If
    End Sub
    Friend Sub updateGraphics_Post(ByRef stg As Integer, ByRef system As systematicFEMmodel3D)
        If simType = simType_shell_beams Then
            ' The slab's result graphics are rebuilt only in stages where the slab is active.
            If slab.isActive(stg) Then slab.updateGraphics_Post(stg, system.project.FEM3D_modelproperties.extrudeView, system.DaldadexTodEEPEXslabresults(SLabFEMresults), system.ShellResultsCoordinator, system.ShowDeform, system.DeformScale, system)
            For i = 0 To piles.Count - 1
                If piles(i).isActive(stg) Then
                    ' A shared beamFEMresults value of -1 means no beam result is selected, so
                    ' active piles fall back to plain mesh drawing.
                    If systematicFEMmodel3D.beamFEMresults = -1 Then
                        piles(i).updateGraphics_Mesh()
                    Else
                        piles(i).updateGraphics_Post(system.beamResults, systematicFEMmodel3D.beamFEMresults, system.ShowDeform, system.DeformScale)
                    End If
                End If
            Next
        ElseIf simType = simType_volumes Then
            ' Volume mode has no result display, so post-processing shows the mesh.
            VolumeSlab.updateGraphics_Mesh()
            For i = 0 To VolumePiles.Count - 1
                VolumePiles(i).updateGraphics_Mesh()
            Next
        End If
    End Sub
    Friend Sub renderGraphics_Post(ByRef stg As Integer, ByRef system As systematicFEMmodel3D)
        If simType = simType_shell_beams Then
            slab.renderGraphics_Post()
            For i = 0 To piles.Count - 1
                ' Uses the same beamFEMresults test as updateGraphics_Post, so each pile draws the
                ' kind of graphics that the update step built for it.
                If systematicFEMmodel3D.beamFEMresults = -1 Then
                    piles(i).renderGraphics_Mesh()
                Else
                    piles(i).renderGraphics_Post()
                End If
            Next
        ElseIf simType = simType_volumes Then
            VolumeSlab.renderGraphics_Mesh()
            For i = 0 To VolumePiles.Count - 1
                VolumePiles(i).renderGraphics_Mesh()
            Next
        End If
    End Sub
End Class
''' <summary>
''' Has no fields, and its constructor does nothing.
''' </summary>
Public Class FEfoundationSolid3D

    Sub New()

    End Sub
End Class
