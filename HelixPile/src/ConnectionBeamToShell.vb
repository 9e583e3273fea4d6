''' <summary>
''' Ties each beam node to the shell node at the same location, using either equalDof lines or
''' six-degree-of-freedom elastic springs. createInterface fills two parallel lists: shell nodes in
''' nodei and beam nodes in nodej, where entry k of each forms one pair. It also builds one spring
''' per pair when connectionType is 2. record writes those springs. recordStage writes, for each
''' pair, the constraint or deactivation that the stage needs.
''' </summary>
Public Class ConnectionBeamToShell
    Public BeamTag As String
    Public ShellTag As String
    Private connectionType As Integer

    Public Const connectionType_rigid As Integer = 0
    Public Const connectionType_translational As Integer = 1
    Public Const connectionType_spring As Integer = 2

    ''' <summary>
    ''' Set only by the second constructor. With the first constructor and connectionType 2, the
    ''' springs are built with zero stiffness.
    ''' </summary>
    Private Kx As Double
    Private Ky As Double
    Private Kz As Double
    Private Krx As Double
    Private Kry As Double
    Private Krz As Double

    Public nodei As New List(Of FEnode3D)
    Public nodej As New List(Of FEnode3D)
    ''' <summary>
    ''' Filled only for connectionType 2, one spring per node pair, so springs(i) belongs to
    ''' nodei(i) and nodej(i).
    ''' </summary>
    Private springs As New List(Of FEspring6DOFelastic3D)

    ''' <summary>
    ''' Create the connection between a beam object and a shell object by searching the overlapping nodes
    ''' </summary>
    Public Sub New(ByRef beamtag As String, ByRef shellTag As String, ByRef connectionType As Integer)
        Me.BeamTag = beamtag
        Me.ShellTag = shellTag
        Me.connectionType = connectionType
    End Sub
    ''' <summary>
    ''' Create the connection between a beam object and a shell object by searching the overlapping nodes
    ''' </summary>
    Public Sub New(ByRef beamtag As String, ByRef shellTag As String, ByRef kx As Double, ByRef ky As Double, ByRef kz As Double, ByRef krx As Double, ByRef kry As Double, ByRef krz As Double)
        Me.BeamTag = beamtag
        Me.ShellTag = shellTag
        ' This constructor always makes a spring connection, whatever value is passed elsewhere.
        Me.connectionType = connectionType_spring
        Me.Kx = kx
        Me.Ky = ky
        Me.Kz = kz
        Me.Krx = krx
        Me.Kry = kry
        Me.Krz = krz
    End Sub
    Public Sub createInterface(ByRef beam As FEgenericBeam3D, ByRef shell As FEslab3D, ByRef eleid As Integer)
        For i = 0 To beam.beamNodes.Count - 1
            ' withinperimeter acts as a cheap filter before scanning every slab node. A beam node
            ' that has no slab node within 0.0001 on all three axes is left unpaired.
            If shell.withinperimeter(beam.beamNodes(i).x, beam.beamNodes(i).y, beam.beamNodes(i).z) Then
                For j = 0 To shell.slabNodes.Count - 1
                    If Math.Abs(shell.slabNodes(j).x - beam.beamNodes(i).x) <= 0.0001 Then
                        If Math.Abs(shell.slabNodes(j).y - beam.beamNodes(i).y) <= 0.0001 Then
                            If Math.Abs(shell.slabNodes(j).z - beam.beamNodes(i).z) <= 0.0001 Then
                                Me.nodei.Add(shell.slabNodes(j))
                                Me.nodej.Add(beam.beamNodes(i))
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
        Next
        ' Example: with eleid 10 and three matched pairs, the springs get ids 11, 12 and 13, and
        ' the caller's eleid ends at 13.
        Me.createELements(eleid)
    End Sub
    Public Sub createELements(ByRef eleid As Integer)
        If Me.connectionType = 2 Then
            For i = 0 To Me.nodei.Count - 1
                Me.springs.Add(New FEspring6DOFelastic3D(eleid + 1, Me.nodei(i), Me.nodej(i), Kx, Ky, Kz, Krx, Kry, Krz))
                eleid = eleid + 1
            Next
        End If
    End Sub
    Public Sub record(ByRef outputfile As IO.StreamWriter)
        If Me.connectionType = 2 Then
            For i = 0 To Me.springs.Count - 1
                Me.springs(i).record(outputfile)
            Next
        End If
    End Sub
    Public Sub recordStage(ByRef stg As Integer, ByRef outputfile As IO.StreamWriter, ByRef active As Boolean)
        If active Then

            For i = 0 To Me.nodei.Count - 1
                If Me.connectionType = 0 Then
                    ' The shell node is written first and the beam node second. Type 1 lists
                    ' degree of freedom 3 after the pair, so only that one is tied.
                    outputfile.writeline("equalDof " + CStr(nodei(i).id) + " " + CStr(nodej(i).id))
                ElseIf Me.connectionType = 1 Then
                    outputfile.writeline("equalDof " + CStr(nodei(i).id) + " " + CStr(nodej(i).id) + " 3 ")
                ElseIf Me.connectionType = 2 Then
                    ' Only the shell node's stage activity decides whether a spring is switched
                    ' off while the connection is active.
                    If (nodei(i).Active(stg) = False) Then
                        outputfile.writeline("EleDeactivate " + CStr(Me.springs(i).eleid))
                    End If
                End If
            Next
        Else
            ' When the whole connection is inactive, every spring is deactivated. Rigid and
            ' translational ties write nothing.
            If Me.connectionType = 2 Then
                For i = 0 To Me.springs.Count - 1
                    outputfile.writeline("EleDeactivate " + CStr(Me.springs(i).eleid))
                Next
            End If
        End If
    End Sub
End Class
