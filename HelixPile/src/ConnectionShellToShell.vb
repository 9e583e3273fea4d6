''' <summary>
''' Joins two slabs at their coincident nodes, using either equalDof lines or six-degree-of-freedom
''' elastic springs. createInterface pairs shell1 nodes (in nodei) with shell2 nodes (in nodej)
''' index by index, then creates the springs. record writes the springs. recordStage emits, per pair
''' and per stage, either the constraint or the deactivation. The element counter is shared with the
''' caller through the eleid argument.
''' </summary>
Public Class ConnectionShellToShell
    Public ShellTag1 As String
    Public ShellTag2 As String
    Private connectionType As Integer

    Public Const connectionType_rigid As Integer = 0
    Public Const connectionType_translational As Integer = 1
    Public Const connectionType_spring As Integer = 2

    Private Kx As Double
    Private Ky As Double
    Private Kz As Double
    Private Krx As Double
    Private Kry As Double
    Private Krz As Double

    Private nodei As New List(Of FEnode3D)
    Private nodej As New List(Of FEnode3D)
    Private springs As New List(Of FEspring6DOFelastic3D)
    Public Sub New(ByRef shelltag1 As String, ByRef shellTag2 As String, ByRef connectionType As Integer)
        Me.ShellTag1 = shelltag1
        Me.ShellTag2 = shellTag2
        Me.connectionType = connectionType
    End Sub
    Public Sub New(ByRef shelltag1 As String, ByRef shellTag2 As String, ByRef kx As Double, ByRef ky As Double, ByRef kz As Double, ByRef krx As Double, ByRef kry As Double, ByRef krz As Double)
        Me.ShellTag1 = shelltag1
        Me.ShellTag2 = shellTag2
        ' Stiffnesses exist only through this constructor. The first constructor with type 2
        ' leaves all six at zero.
        Me.connectionType = connectionType_spring
        Me.Kx = kx
        Me.Ky = ky
        Me.Kz = kz
        Me.Krx = krx
        Me.Kry = kry
        Me.Krz = krz
    End Sub
    Public Sub createInterface(ByRef shell1 As FEslab3D, ByRef shell2 As FEslab3D, ByRef eleid As Integer)
        For i = 0 To shell1.slabNodes.Count - 1
            ' The shell2 perimeter test skips nodes of shell1 that lie outside it. The matching
            ' loop stops at the first shell2 node within 0.0001 on each axis.
            If shell2.withinperimeter(shell1.slabNodes(i).x, shell1.slabNodes(i).y, shell1.slabNodes(i).z) Then
                For j = 0 To shell2.slabNodes.Count - 1
                    If Math.Abs(shell2.slabNodes(j).x - shell1.slabNodes(i).x) <= 0.0001 Then
                        If Math.Abs(shell2.slabNodes(j).y - shell1.slabNodes(i).y) <= 0.0001 Then
                            If Math.Abs(shell2.slabNodes(j).z - shell1.slabNodes(i).z) <= 0.0001 Then
                                ' Both lists are appended in the same step, so index i still
                                ' refers to one pair even though nodej is filled first.
                                Me.nodej.Add(shell2.slabNodes(j))
                                Me.nodei.Add(shell1.slabNodes(i))
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
        Next
        Me.createELements(eleid)
    End Sub
    Public Sub createELements(ByRef eleid As Integer)
        ' The literal 2 is connectionType_spring. Each pair gets one spring, numbered from eleid +
        ' 1 upward.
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
    Public Sub recordStage(ByVal stg As Integer, ByRef outputfile As IO.StreamWriter, ByRef active As Boolean)
        If active Then
            For i = 0 To Me.nodei.Count - 1
                If Me.connectionType = 0 Then
                    outputfile.writeline("equalDof " + CStr(nodei(i).id) + " " + CStr(nodej(i).id))
                ElseIf Me.connectionType = 1 Then
                    outputfile.writeline("equalDof " + CStr(nodei(i).id) + " " + CStr(nodej(i).id) + " 3 ")
                ElseIf Me.connectionType = 2 Then
                    ' A spring is switched off at a stage if either of its two nodes is inactive
                    ' then.
                    If (nodei(i).Active(stg) = False Or nodej(i).Active(stg) = False) Then
                        outputfile.writeline("EleDeactivate " + CStr(Me.springs(i).eleid))
                    End If
                End If
            Next
        Else
            ' Deactivates every spring when the whole connection is off. The constraint types emit
            ' nothing here.
            If Me.connectionType = 2 Then
                For i = 0 To Me.springs.Count - 1
                    outputfile.writeline("EleDeactivate " + CStr(Me.springs(i).eleid))
                Next
            End If
        End If

    End Sub
End Class
