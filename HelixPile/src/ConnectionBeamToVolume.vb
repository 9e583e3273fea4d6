''' <summary>
''' Connects beam nodes lying inside an extruded volume to coincident volume nodes, either by
''' equalDof or by 3-DOF springs. nodei holds volume nodes and nodej beam nodes.
''' </summary>
Public Class ConnectionBeamToVolume
    Public VolTag As String
    Public BeamTag As String
    Public Kx, Ky, Kz As Double
    Private nodei As New List(Of FEnode3D)
    Private nodej As New List(Of FEnode3D)
    Private springs As New List(Of FEspring3DOFelastic3D)

    ''' <summary>
    ''' Connection type 0 = rigid, 1 = springs
    ''' </summary>
    Private connectionType As Integer
    Public Const connectionType_rigid As Integer = 0
    Public Const connectionType_spring As Integer = 1
    ''' <summary>
    ''' Creates a connection object between a beam and a volume. The connection can bee rigid or with springs
    ''' </summary>
    ''' <param name="beamtag">Tag of the beam to be connected</param>
    ''' <param name="connectionType">Type of connection</param>
    Public Sub New(ByRef beamtag As String, ByRef connectionType As Integer)
        ' This constructor leaves VolTag unset and Kx, Ky and Kz at zero.
        Me.BeamTag = beamtag
        Me.connectionType = connectionType
    End Sub
    ''' <summary>
    ''' Creates a connection object between a beam and a volume with given stiffnesses
    ''' </summary>
    Public Sub New(ByRef beamtag As String, ByRef VolTag As String, ByRef kx As Double, ByRef ky As Double, ByRef kz As Double)
        Me.BeamTag = beamtag
        Me.VolTag = VolTag
        Me.connectionType = connectionType_spring
        Me.Kx = kx
        Me.Ky = ky
        Me.Kz = kz
    End Sub
    ''' <summary>
    ''' Create the interface between a beam and a volume
    ''' </summary>
    Public Sub createInterface(ByRef beam As FEgenericBeam3D, ByRef volume As FEgenericExtrudedVolume3D, ByRef eleid As Integer)
        For i = 0 To beam.beamNodes.Count - 1
            ' The min-max box test filters nodes cheaply before the full pointInVolume test and
            ' the node search. Matching uses 0.0001 per coordinate, and the first match is kept.
            If volume.InMinMaxBox(beam.beamNodes(i).x, beam.beamNodes(i).y, beam.beamNodes(i).z) Then
                If volume.pointInVolume(beam.beamNodes(i).x, beam.beamNodes(i).y, beam.beamNodes(i).z) Then
                    For j = 0 To volume.volumeNodes.Count - 1
                        If Math.Abs(volume.volumeNodes(j).x - beam.beamNodes(i).x) <= 0.0001 Then
                            If Math.Abs(volume.volumeNodes(j).y - beam.beamNodes(i).y) <= 0.0001 Then
                                If Math.Abs(volume.volumeNodes(j).z - beam.beamNodes(i).z) <= 0.0001 Then
                                    Me.nodei.Add(volume.volumeNodes(j))
                                    Me.nodej.Add(beam.beamNodes(i))
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Next
        Me.createELements(eleid)
    End Sub
    ''' <summary>
    ''' Create the connection as spring elements
    ''' </summary>
    Public Sub createELements(ByRef eleid As Integer)
        ' Ids run from eleid + 1 upward, one per node pair. eleid ends at the last id used.
        If Me.connectionType = connectionType_spring Then
            For i = 0 To Me.nodei.Count - 1
                Me.springs.Add(New FEspring3DOFelastic3D(eleid + 1, Me.nodei(i), Me.nodej(i), Kx, Ky, Kz))
                eleid = eleid + 1
            Next
        End If
    End Sub
    Public Sub record(ByRef outputfile As IO.StreamWriter)
        If Me.connectionType = connectionType_spring Then
            For i = 0 To Me.springs.Count - 1
                Me.springs(i).record(outputfile)
            Next
        End If
    End Sub
    Public Sub recordStage(ByRef outputfile As IO.StreamWriter, ByRef active As Boolean)
        If active Then
            For i = 0 To Me.nodei.Count - 1
                ' Rigid writes the volume node id first. While active, the spring type writes
                ' nothing.
                If Me.connectionType = connectionType_rigid Then
                    outputfile.writeline("equalDof " + CStr(Me.nodei(i).id) + " " + CStr(Me.nodej(i).id))
                ElseIf Me.connectionType = connectionType_spring Then
                    'do nothing; but this is an error
                End If
            Next
        Else
            ' Only spring connections have elements to deactivate.
            If Me.connectionType = connectionType_spring Then
                For i = 0 To Me.springs.Count - 1
                    outputfile.writeline("EleDeactivate " + CStr(Me.springs(i).eleid))
                Next
            End If
        End If

    End Sub
End Class
