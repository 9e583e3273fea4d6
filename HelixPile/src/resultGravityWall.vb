' Stores the results of a triangular mesh: node-indexed displacement lists and result triangles
' that carry per-corner stresses, pressures, head, discharge and state values. updateTrianglesDu
' pushes the node displacements into each triangle by vertex ID. Each triangle's arrays are first
' filled with three sampled values. The extrapolate methods then turn these into corner values,
' with the mean stored in slot 3. The point queries compute barycentric weights of (vx, vy) from
' the three corners and blend slots 0 to 2 linearly, while PointInTriangle uses the same weights
' to decide whether a point belongs to a triangle.
Imports TriangleNet.Geometry

''' <summary>
''' ux and uy are read by vertex ID minus one, so entry 0 belongs to the vertex whose ID is 1.
''' </summary>
Public Class resultGravityWall
    Public Nodes As New List(Of Vertex)
    Public ux As New List(Of Double)()
    Public uy As New List(Of Double)()
    Public TriangleList As New List(Of ResultTriangle)
    Public active As Boolean
    ''' <summary>
    ''' Empties the four lists but leaves the active flag as it was.
    ''' </summary>
    Sub clear()
        Nodes.Clear()
        ux.Clear()
        uy.Clear()
        TriangleList.Clear()
    End Sub
    ''' <summary>
    ''' Copies displacements into slots 0 to 2 of every triangle's ux and uz; slot 3 is left
    ''' unchanged, so the mean is not updated here.
    ''' </summary>
    Sub updateTrianglesDu()
        For i = 0 To TriangleList.Count - 1
            ' Vertex IDs are treated as 1-based; an ID of 0, or one larger than the list count,
            ' throws an index out of range.
            TriangleList(i).ux(0) = ux(CType(TriangleList(i).Nodei, Point).ID - 1)
            TriangleList(i).ux(1) = ux(CType(TriangleList(i).nodej, Point).ID - 1)
            TriangleList(i).ux(2) = ux(CType(TriangleList(i).nodek, Point).ID - 1)

            ' The vertical list uy fills the triangle's uz array.
            TriangleList(i).uz(0) = uy(CType(TriangleList(i).Nodei, Point).ID - 1)
            TriangleList(i).uz(1) = uy(CType(TriangleList(i).nodej, Point).ID - 1)
            TriangleList(i).uz(2) = uy(CType(TriangleList(i).nodek, Point).ID - 1)
        Next
    End Sub
End Class

''' <summary>
''' Array sizes follow VB bounds, so Sxx(3) has four slots: 0 to 2 per corner and 3 for the mean
''' written by the extrapolate methods.
''' </summary>
Public Class ResultTriangle

    Public triangleid As Integer
    ' Triangle nodes
    Public Nodei As Vertex
    Public nodej As Vertex
    Public nodek As Vertex
    Public gaussPoint As Vertex

    ' Triangle sides
    Public idl As Integer
    Public idm As Integer
    Public idn As Integer

    ' activeness
    Public active As Boolean
    Public activeWater As Boolean

    Public isYielding As Boolean
    Public state(2) As Integer

    Public undrained As Boolean
    ' nodal stresses
    Public Sxx(3) As Double
    Public Szz(3) As Double
    Public Szztot(3) As Double
    Public Sxz(3) As Double
    'nodal displacements
    Public ux(3) As Double
    Public uz(3) As Double

    Public Head(3) As Double
    Public Pressure(3) As Double
    Public PressureUn(3) As Double
    Public Pexces(5) As Double

    Public qx(3) As Double
    Public qy(3) As Double
    Public qabs(3) As Double

    'nodal state variable
    Public lodeAngle(3) As Double
    Public failRatio(3) As Double

    ''' <summary>
    ''' Parameters are untyped, so the coordinates are converted when passed to Vertex; active and
    ''' activeWater default to True and undrained to False.
    ''' </summary>
    Sub New(ByVal triangleid, ByVal idi, ByVal xi, ByVal yi, ByVal idj, ByVal xj, ByVal yj,
         ByVal idk, ByVal xk, ByVal yk, ByVal idl, ByVal idm, ByVal idn, Optional active = True, Optional activeWater = True, Optional undrained = False)
        Me.triangleid = triangleid
        Me.Nodei = New Vertex(xi, yi)
        Me.nodej = New Vertex(xj, yj)
        Me.nodek = New Vertex(xk, yk)

        Me.idl = idl       'ids of triangle sides equal to node ids
        Me.idm = idm
        Me.idn = idn

        Nodei.ID = idi
        nodej.ID = idj
        nodek.ID = idk

        Me.active = active
        Me.activeWater = activeWater

        Me.undrained = undrained
        ' Simplifies to the centroid ((xi+xj+xk)/3, (yi+yj+yk)/3); for corners (0,0), (3,0), (0,3)
        ' it gives (1,1).
        gaussPoint = New Vertex((xi - xk) / 3 + (xj - xk) / 3 + xk, (yi - yk) / 3 + (yj - yk) / 3 + yk)
    End Sub

    ''' <summary>
    ''' Inverts linear interpolation from three interior samples: 5/3 on one sample and -1/3 on the
    ''' others. The sample-to-slot order is rotated, so sample 1 goes to slot 0, sample 2 to slot 1
    ''' and sample 0 to slot 2. For example, Sxx = (0, 3, 0) becomes (5, -1, -1), with mean 1 in
    ''' slot 3. The same pattern is repeated for Szz and Sxz.
    ''' </summary>
    Sub extrapolateInNodes()
        Dim SxxTemp(2) As Double
        SxxTemp(0) = -0.333333333 * Sxx(0) + 1.666666667 * Sxx(1) - 0.333333333 * Sxx(2)
        SxxTemp(1) = -0.333333333 * Sxx(0) - 0.333333333 * Sxx(1) + 1.666666667 * Sxx(2)
        SxxTemp(2) = 1.666666667 * Sxx(0) - 0.333333333 * Sxx(1) - 0.333333333 * Sxx(2)
        ' The mean is taken from the raw samples before they are overwritten; the extrapolated
        ' corners have the same mean.
        Sxx(3) = (Sxx(0) + Sxx(1) + Sxx(2)) / 3
        Sxx(0) = SxxTemp(0)
        Sxx(1) = SxxTemp(1)
        Sxx(2) = SxxTemp(2)

        SxxTemp(0) = -0.333333333 * Szz(0) + 1.666666667 * Szz(1) - 0.333333333 * Szz(2)
        SxxTemp(1) = -0.333333333 * Szz(0) - 0.333333333 * Szz(1) + 1.666666667 * Szz(2)
        SxxTemp(2) = 1.666666667 * Szz(0) - 0.333333333 * Szz(1) - 0.333333333 * Szz(2)
        Szz(3) = (Szz(0) + Szz(1) + Szz(2)) / 3

        Szz(0) = SxxTemp(0)
        Szz(1) = SxxTemp(1)
        Szz(2) = SxxTemp(2)

        SxxTemp(0) = -0.333333333 * Sxz(0) + 1.666666667 * Sxz(1) - 0.333333333 * Sxz(2)
        SxxTemp(1) = -0.333333333 * Sxz(0) - 0.333333333 * Sxz(1) + 1.666666667 * Sxz(2)
        SxxTemp(2) = 1.666666667 * Sxz(0) - 0.333333333 * Sxz(1) - 0.333333333 * Sxz(2)
        Sxz(3) = (Sxz(0) + Sxz(1) + Sxz(2)) / 3
        Sxz(0) = SxxTemp(0)
        Sxz(1) = SxxTemp(1)
        Sxz(2) = SxxTemp(2)
    End Sub

    ''' <summary>
    ''' Applies the same extrapolation and rotation to qx and qy, then fills the corner magnitudes;
    ''' qabs(3) is not set here.
    ''' </summary>
    Sub extrapolateInNodesDischarge()
        Dim xTemp(2) As Double
        xTemp(0) = -0.333333333 * qx(0) + 1.666666667 * qx(1) - 0.333333333 * qx(2)
        xTemp(1) = -0.333333333 * qx(0) - 0.333333333 * qx(1) + 1.666666667 * qx(2)
        xTemp(2) = 1.666666667 * qx(0) - 0.333333333 * qx(1) - 0.333333333 * qx(2)
        qx(3) = (qx(0) + qx(1) + qx(2)) / 3
        qx(0) = xTemp(0)
        qx(1) = xTemp(1)
        qx(2) = xTemp(2)

        xTemp(0) = -0.333333333 * qy(0) + 1.666666667 * qy(1) - 0.333333333 * qy(2)
        xTemp(1) = -0.333333333 * qy(0) - 0.333333333 * qy(1) + 1.666666667 * qy(2)
        xTemp(2) = 1.666666667 * qy(0) - 0.333333333 * qy(1) - 0.333333333 * qy(2)
        qy(3) = (qy(0) + qy(1) + qy(2)) / 3
        qy(0) = xTemp(0)
        qy(1) = xTemp(1)
        qy(2) = xTemp(2)

        qabs(0) = Math.Sqrt((qx(0)) ^ 2 + (qy(0)) ^ 2)
        qabs(1) = Math.Sqrt((qx(1)) ^ 2 + (qy(1)) ^ 2)
        qabs(2) = Math.Sqrt((qx(2)) ^ 2 + (qy(2)) ^ 2)
    End Sub

    ''' <summary>
    ''' Same extrapolation and slot rotation as for stresses, applied to the Lode angle values.
    ''' </summary>
    Sub extrapolateInNodesLodeAngle()
        Dim xTemp(2) As Double
        xTemp(0) = -0.333333333 * lodeAngle(0) + 1.666666667 * lodeAngle(1) - 0.333333333 * lodeAngle(2)
        xTemp(1) = -0.333333333 * lodeAngle(0) - 0.333333333 * lodeAngle(1) + 1.666666667 * lodeAngle(2)
        xTemp(2) = 1.666666667 * lodeAngle(0) - 0.333333333 * lodeAngle(1) - 0.333333333 * lodeAngle(2)
        lodeAngle(3) = (lodeAngle(0) + lodeAngle(1) + lodeAngle(2)) / 3
        lodeAngle(0) = xTemp(0)
        lodeAngle(1) = xTemp(1)
        lodeAngle(2) = xTemp(2)

    End Sub
    ''' <summary>
    ''' Failure ratios are only rotated into the same slot order as the extrapolated fields, not
    ''' extrapolated, so their corner values stay within the sampled range.
    ''' </summary>
    Sub extrapolateInNodesFailureratio()
        Dim xTemp(2) As Double
        xTemp(0) = failRatio(1)
        xTemp(1) = failRatio(2)
        xTemp(2) = failRatio(0)

        failRatio(3) = (failRatio(0) + failRatio(1) + failRatio(2)) / 3
        failRatio(0) = xTemp(0)
        failRatio(1) = xTemp(1)
        failRatio(2) = xTemp(2)
    End Sub

    ''' <summary>
    ''' Computes barycentric weights for Nodei and nodej, then gets the third weight as one minus
    ''' both.
    ''' </summary>
    Function PointInTriangle(ByVal vx, ByVal vy)

        Dim dblTolerance = 0.000001
        Dim dblALPHA1 As Double
        Dim dblALPHA2 As Double
        Dim dblALPHA3 As Double

        ' The shared denominator is twice the signed area. For i=(0,0), j=(1,0), k=(0,1) it equals
        ' 1, and the point (0.25,0.25) gives weights 0.5, 0.25 and 0.25. A degenerate triangle
        ' makes it zero, and the resulting NaN fails every comparison, so the function returns
        ' False.
        dblALPHA1 = ((Me.nodej.Y - Me.nodek.Y) * (vx - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (vy - Me.nodek.Y)) /
                ((Me.nodej.Y - Me.nodek.Y) * (Me.Nodei.X - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (Me.Nodei.Y - Me.nodek.Y))

        dblALPHA2 = ((Me.nodek.Y - Me.Nodei.Y) * (vx - Me.nodek.X) + (Me.Nodei.X - Me.nodek.X) * (vy - Me.nodek.Y)) /
                ((Me.nodej.Y - Me.nodek.Y) * (Me.Nodei.X - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (Me.Nodei.Y - Me.nodek.Y))

        dblALPHA3 = 1 - dblALPHA1 - dblALPHA2

        ' The tolerance of 1e-6 accepts points on an edge, or just outside it, so a point on a
        ' shared edge tests inside both neighbouring triangles.
        If (dblALPHA1 >= -dblTolerance) And (dblALPHA2 >= -dblTolerance) And (dblALPHA3 >= -dblTolerance) Then
            PointInTriangle = True
            Exit Function
        Else
            PointInTriangle = False
            Exit Function
        End If

    End Function


    ''' <summary>
    ''' Weights slot 0 by Nodei, slot 1 by nodej and slot 2 by nodek. A point outside the triangle
    ''' gives negative weights and therefore linear extrapolation. Omitted optional ByRef arguments
    ''' simply discard their results.
    ''' </summary>
    Sub GetValuesAtPoint(ByVal vx, ByVal vy, ByRef sxx, ByRef szz, ByRef P, Optional ByRef Sxz = 0, Optional ByRef ux = 0, Optional ByRef uz = 0)
        Dim l1, l2, l3 As Double

        l1 = ((Me.nodej.Y - Me.nodek.Y) * (vx - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (vy - Me.nodek.Y)) /
                ((Me.nodej.Y - Me.nodek.Y) * (Me.Nodei.X - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (Me.Nodei.Y - Me.nodek.Y))

        l2 = ((Me.nodek.Y - Me.Nodei.Y) * (vx - Me.nodek.X) + (Me.Nodei.X - Me.nodek.X) * (vy - Me.nodek.Y)) /
                ((Me.nodej.Y - Me.nodek.Y) * (Me.Nodei.X - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (Me.Nodei.Y - Me.nodek.Y))

        l3 = 1 - l1 - l2

        sxx = l1 * Me.Sxx(0) + l2 * Me.Sxx(1) + l3 * Me.Sxx(2)
        szz = l1 * Me.Szz(0) + l2 * Me.Szz(1) + l3 * Me.Szz(2)
        Sxz = l1 * Me.Sxz(0) + l2 * Me.Sxz(1) + l3 * Me.Sxz(2)
        ux = l1 * Me.ux(0) + l2 * Me.ux(1) + l3 * Me.ux(2)
        uz = l1 * Me.uz(0) + l2 * Me.uz(1) + l3 * Me.uz(2)

        ' Pressure is taken from Pressure, not from PressureUn or Head.
        P = l1 * Pressure(0) + l2 * Pressure(1) + l3 * Pressure(2)

    End Sub

    ''' <summary>
    ''' Uses the same weights as GetValuesAtPoint, applied to the corner discharge components.
    ''' </summary>
    Sub GetDischargeAtPoint(ByVal vx, ByVal vy, ByRef qx, ByRef qy)
        Dim l1, l2, l3 As Double

        l1 = ((Me.nodej.Y - Me.nodek.Y) * (vx - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (vy - Me.nodek.Y)) /
                ((Me.nodej.Y - Me.nodek.Y) * (Me.Nodei.X - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (Me.Nodei.Y - Me.nodek.Y))

        l2 = ((Me.nodek.Y - Me.Nodei.Y) * (vx - Me.nodek.X) + (Me.Nodei.X - Me.nodek.X) * (vy - Me.nodek.Y)) /
                ((Me.nodej.Y - Me.nodek.Y) * (Me.Nodei.X - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (Me.Nodei.Y - Me.nodek.Y))

        l3 = 1 - l1 - l2

        qx = l1 * Me.qx(0) + l2 * Me.qx(1) + l3 * Me.qx(2)
        qy = l1 * Me.qy(0) + l2 * Me.qy(1) + l3 * Me.qy(2)
    End Sub
    ''' <summary>
    ''' Interpolates the hydraulic head from slots 0 to 2 with the same barycentric weights.
    ''' </summary>
    Function GetHeadAtPoint(ByVal vx As Double, ByVal vy As Double)
        Dim l1, l2, l3 As Double

        l1 = ((Me.nodej.Y - Me.nodek.Y) * (vx - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (vy - Me.nodek.Y)) /
                ((Me.nodej.Y - Me.nodek.Y) * (Me.Nodei.X - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (Me.Nodei.Y - Me.nodek.Y))

        l2 = ((Me.nodek.Y - Me.Nodei.Y) * (vx - Me.nodek.X) + (Me.Nodei.X - Me.nodek.X) * (vy - Me.nodek.Y)) /
                ((Me.nodej.Y - Me.nodek.Y) * (Me.Nodei.X - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (Me.Nodei.Y - Me.nodek.Y))

        l3 = 1 - l1 - l2

        Return l1 * Head(0) + l2 * Head(1) + l3 * Head(2)

    End Function
    ''' <summary>
    ''' Returns only the horizontal displacement; the ByRef coordinates are read and never changed.
    ''' </summary>
    Function GetValuesAtPointUX(ByRef vx As Double, ByRef vy As Double)

        Dim l1, l2, l3 As Double

        l1 = ((Me.nodej.Y - Me.nodek.Y) * (vx - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (vy - Me.nodek.Y)) /
            ((Me.nodej.Y - Me.nodek.Y) * (Me.Nodei.X - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (Me.Nodei.Y - Me.nodek.Y))

        l2 = ((Me.nodek.Y - Me.Nodei.Y) * (vx - Me.nodek.X) + (Me.Nodei.X - Me.nodek.X) * (vy - Me.nodek.Y)) /
            ((Me.nodej.Y - Me.nodek.Y) * (Me.Nodei.X - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (Me.Nodei.Y - Me.nodek.Y))

        l3 = 1 - l1 - l2

        Return l1 * ux(0) + l2 * ux(1) + l3 * ux(2)

    End Function
    Function GetValuesAtPointUY(ByRef vx As Double, ByRef vy As Double)

        Dim l1, l2, l3 As Double

        l1 = ((Me.nodej.Y - Me.nodek.Y) * (vx - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (vy - Me.nodek.Y)) /
            ((Me.nodej.Y - Me.nodek.Y) * (Me.Nodei.X - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (Me.Nodei.Y - Me.nodek.Y))

        l2 = ((Me.nodek.Y - Me.Nodei.Y) * (vx - Me.nodek.X) + (Me.Nodei.X - Me.nodek.X) * (vy - Me.nodek.Y)) /
            ((Me.nodej.Y - Me.nodek.Y) * (Me.Nodei.X - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (Me.Nodei.Y - Me.nodek.Y))

        l3 = 1 - l1 - l2

        Return l1 * uz(0) + l2 * uz(1) + l3 * uz(2)

    End Function
    ''' <summary>
    ''' Gives the same displacements as the ux and uz outputs of GetValuesAtPoint, without the
    ''' stresses or pressure.
    ''' </summary>
    Sub GetdispValuesAtPoint(ByVal vx, ByVal vy, ByRef dx, ByRef dz)
        Dim l1, l2, l3 As Double

        l1 = ((Me.nodej.Y - Me.nodek.Y) * (vx - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (vy - Me.nodek.Y)) /
                ((Me.nodej.Y - Me.nodek.Y) * (Me.Nodei.X - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (Me.Nodei.Y - Me.nodek.Y))

        l2 = ((Me.nodek.Y - Me.Nodei.Y) * (vx - Me.nodek.X) + (Me.Nodei.X - Me.nodek.X) * (vy - Me.nodek.Y)) /
                ((Me.nodej.Y - Me.nodek.Y) * (Me.Nodei.X - Me.nodek.X) + (Me.nodek.X - Me.nodej.X) * (Me.Nodei.Y - Me.nodek.Y))

        l3 = 1 - l1 - l2

        dx = l1 * ux(0) + l2 * ux(1) + l3 * ux(2)
        dz = l1 * uz(0) + l2 * uz(1) + l3 * uz(2)
    End Sub

End Class
