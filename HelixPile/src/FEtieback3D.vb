' Builds a tieback anchor from two parts. A cable runs from the connection point (x1, y1, z1) to
' the start of the grouted zone (x2, y2, z2), and a grouted beam runs from there to (x3, y3, z3).
' Construction first normalises the stage activity flags and shares that array with both parts.
' Almost every other method forwards to both parts, or to the grouted beam alone, for meshing,
' model and interface construction, recording, stage import and graphics. Tag queries resolve to
' the whole assembly, the beam or the cable.
Imports DeepEx2

Public Class FEtieback3D
    Public Tag As String
    Public IsActive() As Boolean
    Public TagConnection As String 'one of the tags TagFrontPlateNode, TagStrutWaleConnection, TagWaleConnection. Handles anchor deletion (for reuse)   '
    Public cable As FEanchor3D
    Public GroutedBeam As FEgenericBeam3D
    Public Sub New(ByRef Tag As String, ByRef tagEle As String, ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double, ByRef x3 As Double, ByRef y3 As Double, ByRef z3 As Double, ByRef isactive1() As Boolean, ByRef groutGraphics As Graphics3DbeamSection, ByRef nSTMAX As Integer)
        Me.Tag = Tag
        Me.TagConnection = tagEle

        ' The flags are rebuilt as their own array with indices 0..nSTMAX, whatever the length of
        ' the input.
        ReDim IsActive(nSTMAX)
        Dim lastIndex As Integer = Math.Min(isactive1.GetUpperBound(0), nSTMAX)
        For i = 0 To lastIndex
            IsActive(i) = isactive1(i)
        Next

        ' Shorter input is padded by repeating its last flag. For example, flags 0..2 with nSTMAX
        ' 5 copy indices 0..2 and set 3..5 to flag 2. Longer input is cut at nSTMAX.
        If lastIndex < nSTMAX Then
            For i = lastIndex + 1 To nSTMAX
                IsActive(i) = IsActive(lastIndex)
            Next
        End If
        ' The beam is created first because the cable's constructor takes the beam's tag as its
        ' end connection.
        Me.GroutedBeam = New FEgenericBeam3D(Tag + "groutedBeam", 1, x2, y2, z2, x3, y3, z3, IsActive, groutGraphics, True)
        Me.cable = New FEanchor3D(Tag + "cable", Me.TagConnection, Me.GroutedBeam.tag, x1, y1, z1, x2, y2, z2, IsActive)
    End Sub

    ''' <summary>
    ''' Prestress is applied through the cable only, and the grouted beam gets none.
    ''' </summary>
    Public Sub AddPrestressAtInstallation(ByRef PrestressFoce As Double)
        cable.AddPrestressAtInstallation(PrestressFoce)
    End Sub

    Public Sub ModifyGroutingProperties(ByRef E As Double, ByRef G As Double, ByRef A As Double, ByRef Iy As Double, ByRef Iz As Double, ByRef J As Double, ByRef theta As Double)
        Me.GroutedBeam.ModifyProperties(E, G, A, Iy, Iz, J, theta, 0)
    End Sub
    Public Sub ModifyCableProperties(ByRef E As Double, ByRef A As Double)
        Me.cable.modifyProperties(E, A)
    End Sub

    ''' <summary>
    ''' Matches the assembly tag, the beam tag or the cable tag, checked in that order.
    ''' </summary>
    Public Function hasTag(ByRef tag As String) As Boolean
        If Me.Tag = tag Then
            Return True
        ElseIf Me.GroutedBeam.tag = tag Then
            Return True
        ElseIf Me.cable.Tag = tag Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns an Object chosen in the same order as hasTag. An unknown tag shows a message box and
    ''' returns 0 instead of a component, so callers must check what they get back.
    ''' </summary>
    Public Function getComponent(ByRef tag As String)

        If Me.Tag = tag Then
            Return Me
        ElseIf Me.GroutedBeam.tag = tag Then
            Return Me.GroutedBeam
        ElseIf Me.cable.Tag = tag Then
            Return Me.cable
        Else
            MsgBox("tag " & tag & " could not be found!")
            Return 0
        End If
    End Function

    Friend Sub addMesh(ByRef mesh3d As Gmsh3D)
        Me.GroutedBeam.addMesh(mesh3d)
        Me.cable.addMesh(mesh3d)
    End Sub

    ''' <summary>
    ''' Only the grouted beam takes part in soil-interface location.
    ''' </summary>
    Friend Sub locateSoilInterface(ByRef system As systematicFEMmodel3D)
        Me.GroutedBeam.locateSoilInterface(system)
    End Sub

    ''' <summary>
    ''' Only the grouted beam creates nodes and elements here. nodes, NodeId and EleId are passed on
    ''' by reference, so any advance the beam makes reaches the caller.
    ''' </summary>
    Public Sub ConstructModel(ByRef mesh3D As Gmsh3D, ByRef nodes As List(Of FEnode3D), ByRef NodeId As Integer, ByRef EleId As Integer, ByRef geotol As Double)
        Me.GroutedBeam.ConstructModel(mesh3D, nodes, NodeId, EleId, geotol)
    End Sub
    Public Function getNode(ByRef x As Double, ByRef y As Double, ByRef z As Double)
        Return Me.GroutedBeam.getNode(x, y, z)
    End Function

    ''' <summary>
    ''' eleid is shared by reference, so the cable starts from whatever value the beam leaves in it.
    ''' </summary>
    Friend Sub ConstructInterfaces(ByRef System As systematicFEMmodel3D, ByRef eleid As Integer)
        Me.GroutedBeam.ConstructInterfaces(System, eleid)
        Me.cable.ConstructInterfaces(System, eleid)
    End Sub

    ''' <summary>
    ''' Writes the grouted beam only, while the interface and stage records that follow also include
    ''' the cable.
    ''' </summary>
    Public Sub record(ByRef outputfile As IO.StreamWriter)
        Me.GroutedBeam.record(outputfile)
    End Sub
    Public Sub recordInterfaces(ByRef outputfile As IO.StreamWriter)
        Me.GroutedBeam.recordInterfaces(outputfile)
        Me.cable.recordInterfaces(outputfile)
    End Sub
    Public Sub recordStage(ByRef outputfile As IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        Me.GroutedBeam.recordStage(outputfile, stg, disablestruct)
        Me.cable.recordStage(outputfile, stg, disablestruct)
    End Sub

    Public Sub updateGraphics_Pre()
        Me.GroutedBeam.updateGraphics_Pre()
        Me.cable.updateGraphics_Pre()
    End Sub
    Public Sub renderGraphics_Pre()
        Me.GroutedBeam.renderGraphics_Pre()
        Me.cable.renderGraphics_Pre()

    End Sub

    Public Sub updateGraphics_Mesh()
        Me.GroutedBeam.updateGraphics_Mesh()
        Me.cable.updateGraphics_Mesh()
    End Sub
    Public Sub renderGraphics_Mesh()
        Me.GroutedBeam.renderGraphics_Mesh()
        Me.cable.renderGraphics_Mesh()
    End Sub


    Public Sub updateGraphics_Post(ByRef beamResults As EulerBeamResults3D, ByRef resultIndex As Integer, ByRef ShowDeform As Boolean, ByRef DeformScale As Double)
        Me.GroutedBeam.updateGraphics_Post(beamResults, resultIndex, ShowDeform, DeformScale)
        ' The cable receives neither the deformation flag nor the scale.
        Me.cable.updateGraphics_Post(beamResults, resultIndex)
    End Sub
    Public Sub updateGraphics_PostMNQ(ByRef beamResults As EulerBeamResults3D, ByRef resultIndex As Integer)
    End Sub
    Public Sub renderGraphics_Post()
        Me.GroutedBeam.renderGraphics_Post()
        Me.cable.renderGraphics_Post()
    End Sub

    ''' <summary>
    ''' Overload for stage-only import. The overload below also passes a stress table, and both
    ''' forward to both parts.
    ''' </summary>
    Public Sub Import(ByRef stg As Integer)
        Me.GroutedBeam.Import(stg)
        Me.cable.Import(stg)
    End Sub

    Public Sub Import(ByRef stresses As Double(,), ByRef stg As Integer)
        Me.GroutedBeam.Import(stresses, stg)
        Me.cable.Import(stresses, stg)
    End Sub
    ''' <summary>
    ''' The same results object is passed to the beam and then to the cable.
    ''' </summary>
    Public Sub adjustMinMax(ByVal beamResults As EulerBeamResults3D)
        Me.GroutedBeam.adjustMinMax(beamResults)
        Me.cable.adjustMinMax(beamResults)
    End Sub
End Class
