''' <summary>
''' Ties beam nodes to soil nodes lying on the beam's line segment, either by equalDof or by 3-DOF
''' springs.
''' </summary>
Public Class connectionBeamToSoil
    Public BeamTag As String
    Public nodesBeam As New List(Of FEnode3D)
    Public nodesSoil As New List(Of FEnode3D)
    Private springElements As New List(Of FEspring3DOFelastic3D)
    ''' <summary>
    ''' the connection type (0 = rigid, 1 = spring element)
    ''' </summary>
    Private connectionType As Integer
    Public Const connectionType_rigid As Integer = 0
    Public Const connectionType_spring As Integer = 1

    ''' <summary>
    ''' Create a beam-soil connection model, the connection can be rigid or given with springs (individual for each degree of freedom)
    ''' </summary>
    Public Sub New(ByRef beamtag As String, ByRef connectionType As Integer)
        Me.BeamTag = beamtag
        Me.connectionType = connectionType
    End Sub
    ''' <summary>
    ''' Given the soil node, the beam-soil interface is created
    ''' </summary>
    ''' <param name="beam">The beam object</param>
    ''' <param name="soilnodes">The list of soil nodes candidate for an eventual interface</param>
    Public Sub locateSoilInterface(ByRef beam As FEgenericBeam3D, ByRef soilnodes As List(Of FEnode3D))
        ' Must run before CreateInterface, which pairs only the soil nodes collected here.
        For i = 0 To soilnodes.Count - 1
            If beam.Line.isInLineSegment(soilnodes(i).x, soilnodes(i).y, soilnodes(i).z) Then
                Me.nodesSoil.Add(soilnodes(i))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Create the interface nodes at the soil
    ''' </summary>
    Public Sub CreateInterface(ByRef beam As FEgenericBeam3D, ByRef eleid As Integer)
        Dim matchedSoil As New List(Of FEnode3D)
        For i = 0 To Me.nodesSoil.Count - 1
            For j = 0 To beam.beamNodes.Count - 1
                ' Coordinates must be exactly equal; no tolerance is applied. Soil nodes without a
                ' coincident beam node are dropped so that nodesSoil and nodesBeam stay paired.
                If Me.nodesSoil(i).x = beam.beamNodes(j).x Then
                    If Me.nodesSoil(i).y = beam.beamNodes(j).y Then
                        If Me.nodesSoil(i).z = beam.beamNodes(j).z Then
                            matchedSoil.Add(Me.nodesSoil(i))
                            Me.nodesBeam.Add(beam.beamNodes(j))
                            Exit For
                        End If
                    End If
                End If
            Next
        Next
        Me.nodesSoil = matchedSoil
        Me.createELements(eleid)
    End Sub
    ''' <summary>
    ''' Create the elements
    ''' </summary>
    Public Sub createELements(ByRef eleid As Integer)
        For i = 0 To Me.nodesBeam.Count - 1
            ' Springs are built for both connection types, each with stiffness 40000000 in all
            ' three directions. record writes them only for type 1.
            Me.springElements.Add(New FEspring3DOFelastic3D(eleid + 1, Me.nodesSoil(i), Me.nodesBeam(i), 40000000, 40000000, 40000000))
            eleid = eleid + 1
        Next
    End Sub
    ''' <summary>
    ''' Record
    ''' </summary>
    Public Sub record(ByRef outputfile As IO.StreamWriter)
        If Me.connectionType = 1 Then
            For i = 0 To Me.springElements.Count - 1
                Me.springElements(i).record(outputfile)
            Next
        End If
    End Sub
    Public Sub recordStage(ByRef stg As Integer, ByRef outputfile As IO.StreamWriter, ByRef Active As Boolean)
        If Active Then
            For i = 0 To Me.nodesSoil.Count - 1
                If Me.connectionType = 0 Then
                    outputfile.writeline("equalDof " + CStr(Me.nodesSoil(i).id) + " " + CStr(nodesBeam(i).id))
                ElseIf Me.connectionType = 1 Then
                    ' For the spring type, a spring is dropped when its soil node is inactive at
                    ' stage stg.
                    If Me.nodesSoil(i).Active(stg) = False Then
                        outputfile.writeline("EleDeactivate " + CStr(springElements(i).eleid))
                    End If
                End If
            Next
        ElseIf Me.connectionType = 1 Then
            For i = 0 To Me.springElements.Count - 1
                outputfile.writeline("EleDeactivate " + CStr(springElements(i).eleid))
            Next
        End If
    End Sub
End Class
