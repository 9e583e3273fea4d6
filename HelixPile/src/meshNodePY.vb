''' <summary>
''' Stores a node's id, coordinates and load values, and writes them as one-line text commands
''' (node, fix, load, recorder) to file number 1. That file must be open before any record call. The
''' 2D variants write only x and z, fixity for X, Z and Ry, and the loads Px, Pz and Myy; the 3D
''' variants add y and the other components.
''' </summary>
Public Class meshNodePY
    Public x, y, z, id, Px, Py, Pz, Mx, Myy, Mz, D, Dx, Dy, ProjectionLength As Single
    Public LfromTOP As Double
    Sub New()

    End Sub
    Sub New(id, x, y, z)
        Me.id = id
        Me.x = x
        Me.y = y
        Me.z = z

    End Sub
    Public Sub recordNode()
        PrintLine(1, "node " & id & " " & x & " " & z)
    End Sub
    Public Sub recordNode3D()
        PrintLine(1, "node " & id & " " & x & " " & y & " " & z)
    End Sub
    Public Sub recordfixity(fixX, fixZ, fixRy)
        PrintLine(1, "fix " & id & " " & fixX & " " & fixZ & " " & fixRy)
    End Sub
    Public Sub recordfixity3D(fixX, fixY, fixZ, fixRx, fixRy, fixRz)
        PrintLine(1, "fix " & id & " " & fixX & " " & fixY & " " & fixZ & " " & fixRx & " " & fixRy & " " & fixRz)
    End Sub
    Public Sub recordPointLoad()
        PrintLine(1, "load " & id & " " & Px & " " & Pz & " " & Myy)
    End Sub
    Public Sub recordPointLoad3D()
        PrintLine(1, "load " & id & " " & Px & " " & Py & " " & Pz & " " & Mx & " " & Myy & " " & Mz)
    End Sub
    Public Sub recordDispRecorder(Optional ByVal dir As Integer = 1)
        PrintLine(1, "recorder Node -file PushoverOut.out -time -node " & id & " -dof " & dir & " disp ")
    End Sub
    Public Function copy()
        ' Only the coordinates are copied; id, the loads and the other fields start at zero.
        Return New meshNodePY With {.x = Me.x, .y = Me.y, .z = Me.z}
    End Function

    Public Function DistanceFromNode(ByRef p As meshNodePY) As Double
        Return Math.Sqrt((p.x - Me.x) ^ 2 + (p.y - Me.y) ^ 2 + (p.z - Me.z) ^ 2)
    End Function

End Class
