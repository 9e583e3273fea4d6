' Holds a four-node shell element and turns loads placed on a slab into nodal load lines, written
' with PrintLine to file number 1, which must already be open. getShapefunctions must run before
' RecordLineLoad or getShapeFunctionsN, because it fills the corner coordinates they read.
' RecordLineLoad samples three points along a segment and maps each into the element's natural
' coordinates through getShapeFunctionsN. It then weights the four shape values and writes one
' load line per node. SlabPointLoad writes its whole load at whichever mesh nodes match its
' coordinates.
Option Explicit On
Imports System.Math
Public Class ShellMit
    Public eletag As Integer
    Public Node1 As Integer
    Public node2 As Integer
    Public node3 As Integer
    Public node4 As Integer
    Public matTag As Integer
    ''' <summary>
    ''' Corner coordinates shared by the load methods; they stay zero until getShapefunctions sets
    ''' them.
    ''' </summary>
    Dim x1, x2, x3, x4, y1, y2, y3, y4 As Double
    'Here we calculate shape functions to evaluate nodal 
    'forces resulted from Slab Loads
    Sub getShapefunctions(slabnodes As List(Of meshNodepy))
        ' The list is treated as ordered by consecutive ids, so an id maps to the index id minus
        ' the first id. For example, if the first id is 101, then nodeid is 100 and node 105 reads
        ' index 4; an id outside the list throws.
        Dim nodeid As Integer = (slabnodes(0).id - 1) 'node id number start (usually 1)
        'assign nodal coordinates
        x1 = slabnodes(Node1 - 1 - nodeid).x
        x2 = slabnodes(node2 - 1 - nodeid).x
        x3 = slabnodes(node3 - 1 - nodeid).x
        x4 = slabnodes(node4 - 1 - nodeid).x
        y1 = slabnodes(Node1 - 1 - nodeid).y
        y2 = slabnodes(node2 - 1 - nodeid).y
        y3 = slabnodes(node3 - 1 - nodeid).y
        y4 = slabnodes(node4 - 1 - nodeid).y
    End Sub
    ''' <summary>
    ''' Integrates a load that varies linearly from qi to qf along the segment from (xi,yi) to
    ''' (xf,yf). It uses three-point Gauss-Legendre quadrature on [0,1], with points 0.1127, 0.5 and
    ''' 0.8873 and weights 0.2778, 0.4444 and 0.2778, which sum to 1.
    ''' </summary>
    Sub RecordLineLoad(xi As Double, yi As Double, xf As Double, yf As Double, qi As Double, qf As Double, forcetype As Integer)
        Dim N1, N2, N3, N4 As Double
        ' A zero-length segment gives d = 0, and then the 0/0 in qk yields NaN for every nodal
        ' value.
        Dim d As Double = Sqrt((xf - xi) ^ 2 + (yf - yi) ^ 2)
        Dim shapeN(3) As Double
        Dim xk, yk, qk As Double
        'Here 3 gauss integration points are used
        '0.1127
        xk = xi + 0.1127 * (xf - xi)
        yk = yi + 0.1127 * (yf - yi)
        ' The distance from the start divided by d is just the sample fraction, so qk = qi + t(qf
        ' - qi); with qi = 2 and qf = 4, the first point gives 2.2254.
        qk = qi + Sqrt((xk - xi) ^ 2 + (yk - yi) ^ 2) * (qf - qi) / d
        shapeN = getShapeFunctionsN(xk, yk)
        N1 += 0.2778 * shapeN(0) * qk
        N2 += 0.2778 * shapeN(1) * qk
        N3 += 0.2778 * shapeN(2) * qk
        N4 += 0.2778 * shapeN(3) * qk
        '0.5
        xk = xi + 0.5 * (xf - xi)
        yk = yi + 0.5 * (yf - yi)
        qk = qi + Sqrt((xk - xi) ^ 2 + (yk - yi) ^ 2) * (qf - qi) / d
        shapeN = getShapeFunctionsN(xk, yk)
        N1 += 0.4444 * shapeN(0) * qk
        N2 += 0.4444 * shapeN(1) * qk
        N3 += 0.4444 * shapeN(2) * qk
        N4 += 0.4444 * shapeN(3) * qk
        '0.8873
        xk = xi + 0.8873 * (xf - xi)
        yk = yi + 0.8873 * (yf - yi)
        qk = qi + Sqrt((xk - xi) ^ 2 + (yk - yi) ^ 2) * (qf - qi) / d
        shapeN = getShapeFunctionsN(xk, yk)
        N1 += 0.2778 * shapeN(0) * qk
        N2 += 0.2778 * shapeN(1) * qk
        N3 += 0.2778 * shapeN(2) * qk
        N4 += 0.2778 * shapeN(3) * qk
        ' Scaling by length turns the [0,1] integral into a force. The four shape values sum to 1
        ' and the weights sum to 1, so a uniform q = 10 over d = 2 totals 20 across the nodes.
        N1 *= d
        N2 *= d
        N3 *= d
        N4 *= d
        'now write the line force according to global directions
        If forcetype = 0 Then 'uniaxial load according to Z global (UP)
            'Z load
            PrintLine(1, "load " & Node1 & " " & 0 & " " & 0 & " " & -N1 & " " & 0 & " " & 0 & " " & 0)
            PrintLine(1, "load " & node2 & " " & 0 & " " & 0 & " " & -N2 & " " & 0 & " " & 0 & " " & 0)
            PrintLine(1, "load " & node3 & " " & 0 & " " & 0 & " " & -N3 & " " & 0 & " " & 0 & " " & 0)
            PrintLine(1, "load " & node4 & " " & 0 & " " & 0 & " " & -N4 & " " & 0 & " " & 0 & " " & 0)
        ElseIf forcetype = 2 Then 'uniaxial load according to X global (right)
            'X load
            PrintLine(1, "load " & Node1 & " " & N1 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & 0)
            PrintLine(1, "load " & node2 & " " & N2 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & 0)
            PrintLine(1, "load " & node3 & " " & N3 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & 0)
            PrintLine(1, "load " & node4 & " " & N4 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & 0)
        ElseIf forcetype = 1 Then 'uniaxial load according to Y global (forward)
            'Y load
            PrintLine(1, "load " & Node1 & " " & 0 & " " & N1 & " " & 0 & " " & 0 & " " & 0 & " " & 0)
            PrintLine(1, "load " & node2 & " " & 0 & " " & N2 & " " & 0 & " " & 0 & " " & 0 & " " & 0)
            PrintLine(1, "load " & node3 & " " & 0 & " " & N3 & " " & 0 & " " & 0 & " " & 0 & " " & 0)
            PrintLine(1, "load " & node4 & " " & 0 & " " & N4 & " " & 0 & " " & 0 & " " & 0 & " " & 0)
        ElseIf forcetype = 3 Then 'uniaxial Moment according to X global (around x axis)
            PrintLine(1, "load " & Node1 & " " & 0 & " " & 0 & " " & 0 & " " & N1 & " " & 0 & " " & 0)
            PrintLine(1, "load " & node2 & " " & 0 & " " & 0 & " " & 0 & " " & N2 & " " & 0 & " " & 0)
            PrintLine(1, "load " & node3 & " " & 0 & " " & 0 & " " & 0 & " " & N3 & " " & 0 & " " & 0)
            PrintLine(1, "load " & node4 & " " & 0 & " " & 0 & " " & 0 & " " & N4 & " " & 0 & " " & 0)
        ElseIf forcetype = 4 Then 'uniaxial Moment according to Y global (around y axis)
            PrintLine(1, "load " & Node1 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & N1 & " " & 0)
            PrintLine(1, "load " & node2 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & N2 & " " & 0)
            PrintLine(1, "load " & node3 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & N3 & " " & 0)
            PrintLine(1, "load " & node4 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & N4 & " " & 0)
        ElseIf forcetype = 5 Then 'uniaxial Moment according to Z global (around z axis)
            PrintLine(1, "load " & Node1 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & N1)
            PrintLine(1, "load " & node2 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & N2)
            PrintLine(1, "load " & node3 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & N3)
            PrintLine(1, "load " & node4 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & 0 & " " & N4)
        End If

    End Sub
    ''' <summary>
    ''' Inverts the bilinear map by solving alpha·X·Y + delta·X + beta·Y + phi = 0 and zeta·X·Y +
    ''' epsilon·X + theta·Y + psi = 0 for natural coordinates X and Y. Subtracting zeta/alpha times
    ''' the first equation from the second gives the line Y = argu1·X + argu2, and substituting it
    ''' gives the quadratic A·X² + B·X + C = 0.
    ''' </summary>
    Function getShapeFunctionsN(xp As Double, yp As Double)
        Dim result(3) As Double
        Dim beta As Double = x3 + x4 - x1 - x2
        Dim delta As Double = x2 + x3 - x1 - x4
        Dim alpha As Double = x1 - x2 + x3 - x4
        Dim phi As Double = x1 + x2 + x3 + x4 - 4 * xp
        Dim theta As Double = y3 + y4 - y1 - y2
        Dim epsilon As Double = y2 + y3 - y1 - y4
        Dim zeta As Double = y1 - y2 + y3 - y4
        Dim psi As Double = y1 + y2 + y3 + y4 - 4 * yp
        Dim argu1 As Double = -(zeta / alpha * delta - epsilon) / (zeta / alpha * beta - theta)
        Dim argu2 As Double = -(zeta / alpha * phi - psi) / (zeta / alpha * beta - theta)
        Dim A As Double = alpha * argu1
        Dim B As Double = delta + argu1 * beta + alpha * argu2
        Dim C As Double = phi + argu2 * beta
        Dim delta_ As Double = B ^ 2 - 4 * A * C
        Dim X_1 As Double = (-B + Sqrt(delta_)) / 2 / A
        Dim X_2 As Double = (-B - Sqrt(delta_)) / 2 / A
        Dim y_1 As Double = argu1 * X_1 + argu2
        Dim y_2 As Double = argu1 * X_2 + argu2
        ' With no bilinear term both equations are already linear and are solved directly.
        If alpha = 0 And zeta = 0 Then
            X_1 = (theta * phi - beta * psi) / (beta * epsilon - delta * theta)
            y_1 = (delta * psi - phi * epsilon) / (beta * epsilon - delta * theta)
        End If
        Dim Csi, Eeta As Double
        ' Bounds are inclusive and the first root wins when both lie inside the reference square.
        If X_1 >= -1 And X_1 <= 1 And y_1 >= -1 And y_1 <= 1 Then
            Csi = y_1
            Eeta = X_1
        ElseIf X_2 >= -1 And X_2 <= 1 And y_2 >= -1 And y_2 <= 1 Then
            Csi = y_2
            Eeta = X_2
        Else
            ' If neither root lies inside, Csi and Eeta keep their default of 0, so every shape
            ' value becomes 0.25.
            MsgBox("shape function return out of boundaries!", MsgBoxStyle.Critical)
        End If
        ' Node 1 sits at Csi = Eeta = -1, node 2 at Eeta = +1, node 3 at both +1 and node 4 at Csi
        ' = +1; each function equals 1 at its own node and 0 at the others.
        result(0) = 1 / 4 * (1 - Csi - Eeta + Csi * Eeta)
        result(1) = 1 / 4 * (1 - Csi + Eeta - Csi * Eeta)
        result(2) = 1 / 4 * (1 + Csi + Eeta + Csi * Eeta)
        result(3) = 1 / 4 * (1 + Csi - Eeta - Csi * Eeta)
        Return result
    End Function

    Sub New(eletag, node1, node2, node3, node4, mattag)
        Me.eletag = eletag
        Me.Node1 = node1
        Me.node2 = node2
        Me.node3 = node3
        Me.node4 = node4
        Me.matTag = mattag
    End Sub
    Sub record()
        ' Writes one element line: its tag, its four node ids in order, then its material tag.
        PrintLine(1, "element ShellMITC4 " & eletag & " " & Node1 & " " & node2 & " " & node3 & " " & node4 & " " & matTag)
    End Sub
End Class
''' <summary>
''' A concentrated force and moment set, placed at (xc, yc) or at (xc, yc, zc).
''' </summary>
Public Class SlabPointLoad
    Public Px As Double
    Public Py As Double
    Public Pz As Double
    Public Mx As Double
    Public My As Double
    Public Mz As Double
    Public xc As Double
    Public yc As Double
    Public zc As Double
    Public isdynamic As Boolean
    Public excitationid As Integer
    ''' <summary>
    ''' This overload leaves zc at 0. In both overloads excitationid is kept only for dynamic loads
    ''' and otherwise stays 0.
    ''' </summary>
    Sub New(Px, Py, Pz, Mx, My, Mz, xc, yc, isdynamic, Optional excitationid = 0)
        Me.Px = Px
        Me.Py = Py
        Me.Pz = Pz
        Me.Mx = Mx
        Me.My = My
        Me.Mz = Mz
        Me.xc = xc
        Me.yc = yc
        Me.isdynamic = isdynamic
        If isdynamic Then
            Me.excitationid = excitationid
        End If
    End Sub
    Sub New(Px, Py, Pz, Mx, My, Mz, xc, yc, zc, isdynamic, Optional excitationid = 0)
        Me.Px = Px
        Me.Py = Py
        Me.Pz = Pz
        Me.Mx = Mx
        Me.My = My
        Me.Mz = Mz
        Me.xc = xc
        Me.yc = yc
        Me.zc = zc
        Me.isdynamic = isdynamic
        If isdynamic Then
            Me.excitationid = excitationid
        End If
    End Sub
    Sub recordLoad(nodes)
        For i As Integer = 0 To (nodes.count - 1)
            ' Nodes match when x and y agree to five decimals, with z ignored. Every matching node
            ' receives the full load, and no match writes nothing.
            If Math.Round(nodes(i).x, 5) = Math.Round(xc, 5) And Math.Round(nodes(i).Y, 5) = Math.Round(yc, 5) Then
                PrintLine(1, "load " & nodes(i).id & " " & Px & " " & Py & " " & Pz & " " & Mx & " " & My & " " & Mz)
            End If
        Next
    End Sub
    Sub recordLoadOpensees(ByRef nodes As List(Of FEnode3D))
        For i = 0 To (nodes.Count - 1)
            ' Here z must also match to five decimals, so stacked nodes that share x and y are
            ' told apart.
            If Math.Round(nodes(i).x, 5) = Math.Round(xc, 5) And Math.Round(nodes(i).y, 5) = Math.Round(yc, 5) And Math.Round(nodes(i).z, 5) = Math.Round(zc, 5) Then
                PrintLine(1, "load " & nodes(i).id & " " & Px & " " & Py & " " & Pz & " " & Mx & " " & My & " " & Mz)
            End If
        Next
    End Sub
End Class
