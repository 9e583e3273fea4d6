''' <summary>
''' Element classes that store their tags, node ids and properties, and write structural-analysis
''' input commands with PrintLine to file number 1, which must already be open before any record
''' method runs. Beam and fiber elements take node objects and keep only their id; gap and link
''' elements take node ids directly. Each beam-type record writes a geomTransf before its element
''' and reuses the element tag as the transformation tag, so every beam gets its own transformation.
''' </summary>
Public Class ElasticBeam
    Public eletag As Integer
    Private Nodei As Integer
    Private nodej As Integer
    Private A As Double
    Private E As Double
    Private G As Double
    Private J As Double
    Private Iy As Double
    Private Iz As Double
    Private dirx As Double
    Private diry As Double
    Private dirz As Double
    Private mass As Double
    ''' <summary>
    ''' Parameters are untyped, so the CInt and CDbl conversions below throw on non-numeric input.
    ''' The node arguments must expose an id member, read late-bound.
    ''' </summary>
    Public Sub New(ByVal eletag, Nodei, Nodej, A, E, G, J, Iy, Iz, dirx, diry, dirz, mass)
        Me.eletag = CInt(eletag)
        Me.Nodei = CInt(Nodei.id)
        Me.nodej = CInt(Nodej.id)
        Me.A = CDbl(A)
        Me.E = CDbl(E)
        Me.G = CDbl(G)
        Me.J = CDbl(J)
        Me.Iy = CDbl(Iy)
        Me.Iz = CDbl(Iz)
        Me.dirx = CDbl(dirx)
        Me.diry = CDbl(diry)
        Me.dirz = CDbl(dirz)
        Me.mass = CDbl(mass)
    End Sub
    Public Sub record()
        PrintLine(1, "geomTransf Linear " & eletag & " " & dirx & " " & diry & " " & dirz)
        PrintLine(1, "element elasticBeamColumn " & eletag & " " & Nodei & " " & nodej & " " & A & " " & E & " " & G & " " & J & " " & Iy & " " & Iz & " " & eletag & " -mass " & mass)
    End Sub
    ''recordGravityLoad MUST be run only after the assignment of mass
    ''dir  = 0  local X
    ''dir  = 1  local Y 
    ''dir  = 2 local z load defined is in units of force per unit of length
    Public Sub recordGravityLoad(q, dir)
        ' Weight per length is added to q. For example, mass 2 and q 0 give qee -19.62, so dir 0
        ' writes "0 0 19.62". Any dir other than 0, 1 or 2 writes nothing.
        Dim qee = -mass * 9.81 + q
        If dir = 0 Then
            PrintLine(1, "eleLoad -ele " & eletag & " -type -beamUniform  0 0 " & -qee)
        ElseIf dir = 1 Then
            PrintLine(1, "eleLoad -ele " & eletag & " -type -beamUniform " & qee & " 0 0 ")
        ElseIf dir = 2 Then
            PrintLine(1, "eleLoad -ele " & eletag & " -type -beamUniform  0 " & qee & " 0 ")
        End If

    End Sub
End Class
Public Class FiberElement
    Public eletag As Integer
    Private Nodei As Integer
    Private nodej As Integer
    Public sectag As Integer
    Private dirx As Double
    Private diry As Double
    Private dirz As Double
    Private mass As Double
    Private intg As Double
    Private L As Double
    Public Sub New(ByVal eletag, Nodei, Nodej, L, sectag, intg, dirx, diry, dirz, mass)
        Me.L = CDbl(L)
        Me.eletag = CInt(eletag)
        Me.Nodei = CInt(Nodei.id)
        Me.nodej = CInt(Nodej.id)
        Me.sectag = CInt(sectag)
        Me.dirx = CDbl(dirx)
        Me.diry = CDbl(diry)
        Me.dirz = CDbl(dirz)
        Me.mass = CDbl(mass)
        Me.intg = CDbl(intg)
    End Sub
    Public Sub recordGravityLoad(q, dir)
        ' Unlike ElasticBeam, the weight enters with a positive sign here and is negated when
        ' printed.
        Dim qee As Double = mass * 9.81 + q
        ' Only dir 2 produces output. Dir 0 and 1 write nothing.
        If dir = 0 Then
        ElseIf dir = 1 Then
        ElseIf dir = 2 Then
            ' The line load is lumped as half of qee*L at each end node in the third translational
            ' component. For example, mass 1, q 0 and L 2 give -9.81 at each node.
            PrintLine(1, "load " & Nodei & " " & "0 0 " & -qee * L / 2 & " 0 0 0")
            PrintLine(1, "load " & nodej & " " & "0 0 " & -qee * L / 2 & " 0 0 0")
        End If
    End Sub
    Public Sub record()
        PrintLine(1, "geomTransf Linear " & eletag & " " & dirx & " " & diry & " " & dirz)
        ' Integration points and section tag are written in that order. The section tag must refer
        ' to a section defined elsewhere.
        PrintLine(1, "element forceBeamColumn " & eletag & " " & Nodei & " " & nodej & " " & intg & " " & sectag & " " & eletag & " -mass " & mass)
    End Sub
End Class
Public Class GapElement
    Public eletag As Integer
    Private Nodei As Integer
    Private nodej As Integer
    Private matid As Integer
    Private E As Double
    Private Fy As Double
    Private gap As Double
    Private dir As Double
    Public Sub New(eletag, Nodei, Nodej, matid, E, Fy, gap, dir)
        Me.eletag = CInt(eletag)
        Me.Nodei = CInt(Nodei)
        Me.nodej = CInt(Nodej)
        Me.E = CDbl(E)
        Me.Fy = CDbl(Fy)
        Me.dir = CDbl(dir)
        Me.gap = CDbl(gap)
        Me.matid = CInt(matid)
    End Sub
    Public Sub record()
        ' The material is written before the element so that matid exists when the zeroLength
        ' element refers to it. The gap tag and the element tag are stored separately.
        PrintLine(1, "uniaxialMaterial ElasticPPGap " & matid & " " & E & " " & Fy & " " & gap)
        PrintLine(1, "element zeroLength " & eletag & "  " & Nodei & "   " & nodej & " -mat  " & matid & " -dir " & dir)
    End Sub

End Class
Public Class LinkElement
    Public eletag As Integer
    Private Nodei As Integer
    Private nodej As Integer
    Private Matxid As Integer
    Private Matyid As Integer
    Private Matzid As Integer
    Public Sub New(eletag, Nodei, Nodej, matxid, matyid, matzid)
        Me.eletag = CInt(eletag)
        Me.Nodei = CInt(Nodei)
        Me.nodej = CInt(Nodej)
        Me.Matxid = CInt(matxid)
        Me.Matyid = CInt(matyid)
        Me.Matzid = CInt(matzid)
    End Sub
    Public Sub record()
        ' The three material tags map to directions 1, 2 and 3 with a fixed local orientation.
        ' These materials are not written here and must be defined beforehand.
        PrintLine(1, "element twoNodeLink  " & eletag & "  " & Nodei & "   " & nodej & " -mat  " & Matxid & "  " & Matyid & "  " & Matzid & " -dir 1 2 3 -orient 1 0 0 0 1 0")
    End Sub

End Class
Public Class quad
    Dim eletag As Integer
    Public Node1 As Integer
    Public node2 As Integer
    Public node3 As Integer
    Public node4 As Integer
    Dim matTag As Integer
    Public Sub new(ByVal eletag, ByVal node1, ByVal node2, ByVal node3, ByVal node4, ByVal mattag)
        Me.eletag = CInt(eletag)
        Me.Node1 = CInt(node1)
        Me.node2 = CInt(node2)
        Me.node3 = CInt(node3)
        Me.node4 = CInt(node4)
        Me.matTag = CInt(mattag)
    End Sub
    Sub record()
        ' Node order is passed through unchanged, so callers set the shell's corner ordering. The
        ' last value is the tag written as matTag.
        PrintLine(1, "  element" & vbTab & "ShellMITC4 " & eletag & " " & Node1 & " " & node2 & " " & node3 & " " & node4 & " " & matTag)
    End Sub
End Class
''' <summary>
''' Holds only an id.
''' </summary>
Public Class materialLORNETIA
    Public id As Integer
End Class
