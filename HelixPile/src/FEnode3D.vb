Public Class FEnode3D

    Public x As Double
    Public y As Double
    Public z As Double
    Public id As Integer

    Public Ndof As Integer

    Public SuperStructure As Boolean = False

    Public Active() As Boolean
    'use array (at stages all the nodes activated at 1 (use array then).
    Public hasVirtualCoord As Boolean = False
    Public xv, yv, zv As Double 'a major matter when it comes to determine whether the soil node is constrained to a particular line.


    '3D Nodes has translational and rotational movement
    Public ux, uy, uz As Double
    Public rx, ry, rz As Double

    ''' <summary>
    ''' Virtual coordinates start equal to the real ones, so a node never given AddVirtualCoord
    ''' reports its own position.
    ''' </summary>
    Sub New(ByVal id As Integer, ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal Ndof As Integer)
        'this shall be used for the generation of semi - infinite elements
        Me.id = id
        Me.x = x
        Me.y = y
        Me.z = z
        Me.Ndof = Ndof

        xv = x
        yv = y
        zv = z
    End Sub


    Public Sub AddVirtualCoord(ByVal xv As Double, ByVal yv As Double, ByVal zv As Double)
        Me.xv = xv
        Me.yv = yv
        Me.zv = zv
    End Sub

    ''' <summary>
    ''' Only id, coordinates, Ndof and, when flagged, virtual coordinates carry over.
    ''' hasVirtualCoord, Active, SuperStructure and the displacements keep their defaults. The
    ''' return type is Object.
    ''' </summary>
    Public Function copyme()
        Dim newnode As New FEnode3D(Me.id, Me.x, Me.y, Me.z, Me.Ndof)
        If Me.hasVirtualCoord = True Then
            newnode.AddVirtualCoord(Me.xv, Me.yv, Me.zv)
        End If
        Return newnode
    End Function

    ''' <summary>
    ''' Resets displacements and rotations only. Coordinates and virtual coordinates stay.
    ''' </summary>
    Public Sub clearDisp()
        Me.ux = 0.0
        Me.uy = 0.0
        Me.uz = 0.0
        Me.rx = 0.0
        Me.ry = 0.0
        Me.rz = 0.0
    End Sub


End Class
