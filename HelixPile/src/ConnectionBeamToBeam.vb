'''<summary>
''' A class to model the connection between two beams (eg., a connecting element)
''' </summary>
''' <summary>
''' Links two beams either by equalDof constraints or by 6-DOF elastic springs, depending on
''' connectionType. nodei and nodej are parallel lists: entry k of each forms one node pair.
''' </summary>
Public Class ConnectionBeamToBeam
    ''' <summary>
    ''' type = 0 is a beam to beam connection defined by its cooridinates
    ''' type = 1 is a side to side connection defined by the number of the side (0,1, 2, or 3 for a quadrilateral beam)
    ''' </summary>
    Public type As Integer = 0
    Public Const type_autoLocationBased As Integer = 0
    Public Const type_sidesBased As Integer = 1
    Public Beam1Tag As String
    Private Beam1Side As Integer
    Public Beam2Tag As String
    Private Beam2side As Integer

    ''' <summary>
    ''' Connection type 0 = rigid, 1 = translational, 2= springs
    ''' </summary>
    Public connectionType As Integer = 0
    Public Const connectionType_rigid As Integer = 0
    Public Const connectionType_translational As Integer = 1
    Public Const connectionType_spring As Integer = 2
    Public Const connectionType_SameNode As Integer = 3

    ''' <summary>
    ''' Values of the spring stiffnesses
    ''' </summary>
    Private Kx As Double
    Private Ky As Double
    Private Kz As Double
    Private Krx As Double
    Private Kry As Double
    Private Krz As Double

    ''' <summary>
    ''' the nodes with the beamtag
    ''' </summary>
    Private nodei As New List(Of FEnode3D)
    ''' <summary>
    ''' the nodes with the beamtag2
    ''' </summary>
    Private nodej As New List(Of FEnode3D)
    ''' <summary>
    ''' Connecting springs
    ''' </summary>
    Private springs As New List(Of FEspring6DOFelastic3D)

    ''' <summary>
    ''' Create connection between beams. Beams are automtically searched to find the overlapping nodes only
    ''' </summary>
    ''' <param name="beam1tag">Tag of the first beam</param>
    ''' <param name="beam2tag">Tag of the second beam</param>
    Public Sub New(ByRef beam1tag As String, ByRef beam2tag As String, ByRef connectiontype As Integer)
        Me.Beam1Tag = beam1tag
        Me.Beam2Tag = beam2tag
        Me.connectionType = connectiontype
    End Sub
    ''' <summary>
    ''' Creates a connection between two beams, user specifies the stiffnesses (constant, not the same as the generic connection object used for the substructure)
    ''' </summary>
    ''' <param name="beam1tag">Tag of the first beam</param>
    ''' <param name="beam2tag">Tag of the second beam</param>
    Public Sub New(ByRef beam1tag As String, ByRef beam2tag As String, ByRef connectiontype As Integer, ByRef kx As Double, ByRef ky As Double, ByRef kz As Double, ByRef krx As Double, ByRef kry As Double, ByRef krz As Double)
        Me.Beam1Tag = beam1tag
        Me.Beam2Tag = beam2tag
        Me.connectionType = connectiontype
        Me.Kx = kx
        Me.Ky = ky
        Me.Kz = kz
        Me.Krx = krx
        Me.Kry = kry
        Me.Krz = krz
    End Sub
    ''' <summary>
    ''' Creates a connection between two beams. User specifies the two sides of the beams that are connected 
    ''' </summary>
    Public Sub New(ByRef beam1tag As String, ByRef beam1side As Integer, ByRef beam2tag As String, ByRef beam2side As Integer, ByRef connectiontype As Integer)
        ' Only this constructor selects side-based matching. The other two keep type 0, so their
        ' nodes are matched by location.
        type = 1
        Me.Beam1Tag = beam1tag
        Me.Beam2Tag = beam2tag
        Me.Beam1Side = beam1side
        Me.Beam2side = beam2side
        Me.connectionType = connectiontype
    End Sub
    ''' <summary>
    ''' Interface creator global call, can be either on the whole nodal locations or on the side
    ''' </summary>
    Public Sub createInterface(ByRef beam1 As FEgenericBeam3D, ByRef beam2 As FEgenericBeam3D, ByRef eleid As Integer)
        ' A type other than 0 or 1 leaves both node lists empty. No springs are then made, and
        ' checkWarnings reports the connection.
        If type = type_autoLocationBased Then
            createInterface_location(beam1, beam2)
        ElseIf type = type_sidesBased Then
            createInterface_side(beam1, beam2)
        End If
        ' eleid is passed by reference and advanced once per spring, so the caller's counter ends
        ' at the last id used.
        createELements(eleid)
    End Sub
    ''' <summary>
    ''' Identifies the common nodes between the beams and specifies which nodes of the beam will be cooperating
    ''' </summary>
    ''' <param name="beam1">The first beam</param>
    ''' <param name="beam2">The second beam</param>
    Public Sub createInterface_location(ByRef beam1 As FEgenericBeam3D, ByRef beam2 As FEgenericBeam3D)
        For i = 0 To beam1.beamNodes.count - 1
            For j = 0 To beam2.beamNodes.count - 1
                ' Nodes count as shared when x, y and z each differ by at most 0.0001. Exit For
                ' keeps only the first beam2 match, so each beam1 node gives at most one pair.
                If Math.Abs(beam1.beamNodes(i).x - beam2.beamNodes(j).x) <= 0.0001 Then
                    If Math.Abs(beam1.beamNodes(i).y - beam2.beamNodes(j).y) <= 0.0001 Then
                        If Math.Abs(beam1.beamNodes(i).z - beam2.beamNodes(j).z) <= 0.0001 Then
                            Me.nodei.Add(beam1.beamNodes(i))
                            Me.nodej.Add(beam2.beamNodes(j))
                            Exit For
                        End If
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Creates the interface at the sides of the two beams specified
    ''' </summary>
    Public Sub createInterface_side(ByRef beam1 As FEgenericBeam3D, ByRef beam2 As FEgenericBeam3D)
        ' Side 0 takes the first node of the beam and side 1 the last. Any other value on either
        ' beam adds nothing to either list, so the lists stay parallel.
        If (Beam1Side = 0 Or Beam1Side = 1) And (Beam2side = 0 Or Beam2side = 1) Then
            Me.nodei.Add(If(Beam1Side = 0, beam1.beamNodes(0), beam1.beamNodes(beam1.beamNodes.Count - 1)))
            Me.nodej.Add(If(Beam2side = 0, beam2.beamNodes(0), beam2.beamNodes(beam2.beamNodes.Count - 1)))
        End If
    End Sub
    ''' <summary>
    ''' Create the connecting elements
    ''' </summary>
    Public Sub createELements(ByRef eleid As Integer)
        ' Springs are built only for the spring type. Ids start at eleid + 1: with eleid = 10 and
        ' three pairs, the springs get 11, 12 and 13, and eleid ends at 13.
        If Me.connectionType = 2 Then
            For i = 0 To Me.nodei.Count - 1
                Me.springs.Add(New FEspring6DOFelastic3D(eleid + 1, Me.nodei(i), Me.nodej(i), Kx, Ky, Kz, Krx, Kry, Krz))
                eleid = eleid + 1
            Next
        End If
    End Sub
    ''' <summary>
    ''' Issues warnings if connection could not be made (eg., no equal nodes or no eadge etc...)
    ''' </summary>
    Public Sub checkWarnings(ByRef Warnings As List(Of String))
        ' Either list being empty means no pair was formed.
        If Me.nodei.Count = 0 Or Me.nodej.Count = 0 Then
            Warnings.Add("Issues in connection between " + Beam1Tag + " and " + Beam2Tag)
        End If
    End Sub
    ''' <summary>
    ''' Record in OPENSEES file
    ''' </summary>
    Public Sub record(ByRef outputfile As IO.StreamWriter)
        ' Rigid and translational connections have no elements here; they appear only as equalDof
        ' lines from recordStage.
        If Me.connectionType = 2 Then
            For i = 0 To Me.springs.Count - 1
                Me.springs(i).record(outputfile)
            Next
        End If
    End Sub
    ''' <summary>
    ''' When active, writes equalDof with the beam2 node first. Rigid ties all DOFs and
    ''' translational ties only DOF 3. When inactive, every spring is deactivated; the other types
    ''' have no springs, so nothing is written.
    ''' </summary>
    Public Sub recordStage(ByRef outputfile As IO.StreamWriter, ByRef Active As Boolean)
        If Active Then
            For i = 0 To Me.nodei.Count - 1
                If Me.connectionType = 0 Then
                    outputfile.writeline("equalDof " + CStr(Me.nodej(i).id) + " " + CStr(Me.nodei(i).id))
                ElseIf Me.connectionType = 1 Then
                    outputfile.writeline("equalDof " + CStr(Me.nodej(i).id) + " " + CStr(Me.nodei(i).id) + " 3 ")
                ElseIf Me.connectionType = 2 Then
                    'do nothing
                End If
            Next
        Else
            For i = 0 To Me.springs.Count - 1
                outputfile.writeline("EleDeactivate " + CStr(Me.springs(i).eleid))
            Next
        End If
    End Sub
End Class
