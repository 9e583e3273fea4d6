''' <summary>
''' Single-direction (translational) nonlinear spring between two nodes, e.g. the axial soil
''' reaction of a helix plate; its force-displacement law is the uniaxial material matId.
''' </summary>
Public Class FEspring3D
    Public eleid As Integer
    Public nodei As FEnode3D
    Public nodej As FEnode3D
    Public matId As Integer
    Public dir As Integer = 3

    Public Sub New(ByVal eleid As Integer, ByRef nodei As FEnode3D, ByRef nodej As FEnode3D, ByVal matId As Integer, Optional ByVal dir As Integer = 3)
        Me.eleid = eleid : Me.nodei = nodei : Me.nodej = nodej : Me.matId = matId : Me.dir = dir
    End Sub

    ''' <summary>OpenSees zeroLength element, to file number 1.</summary>
    Public Sub recordOpensees()
        PrintLine(1, "element zeroLength " & eleid & " " & nodei.id & " " & nodej.id & " -mat " & matId & " -dir " & dir)
    End Sub
End Class
