' Spreads a line load of force and moment per unit length, given per stage, onto the slab nodes
' lying on a 3D segment, and writes them out as point loads. FindSlabNodes must run before record:
' it fills LoadNodes in order of distance from the first endpoint and builds Leq, whose entry i is
' the tributary length of LoadNodes(i). record scales the chosen stage's intensities by those
' lengths. updateGraphics rebuilds the arrows and outline that renderGraphics later draws. addMesh
' only registers the segment with the mesher.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Public Class FEslabLineLoad3D

    Public qx() As Double
    Public qy() As Double
    Public qz() As Double

    Public mx() As Double
    Public my() As Double
    Public mz() As Double
    Public x1, y1, z1, x2, y2, z2 As Double  'line endpoints
    Public Line As FEline3D

    Public isActive() As Boolean
    Public MeshRefinement As Double

    Public LoadNodes As New List(Of FEnode3D)
    Public Leq As New List(Of Double) 'Equivalent Nodal Load length
    Private graphicObjects3D As New List(Of GraphicsObjectInt)

    Sub New(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double, ByRef qx() As Double, ByRef qy() As Double, ByRef qz() As Double, ByRef mx() As Double, ByRef my() As Double, ByRef mz() As Double, ByRef isActive() As Boolean, ByRef meshrefinement As Double)
        Me.MeshRefinement = meshrefinement
        Me.isActive = isActive

        Me.x1 = x1
        Me.y1 = y1
        Me.z1 = z1

        Me.x2 = x2
        Me.y2 = y2
        Me.z2 = z2

        Me.qx = qx
        Me.qy = qy
        Me.qz = qz

        Me.mx = mx
        Me.my = my
        Me.mz = mz

        Line = New FEline3D(x1, y1, z1, x2, y2, z2)

    End Sub

    Friend Sub addMesh(ByRef mesh3d As Gmsh3D)
        Dim i1, i2, seg_id As Integer
        ' addgetPoint returns an index into mesh3d.points for each endpoint. The segment is then
        ' added between those two points, and its id is not kept.
        i1 = mesh3d.addgetPoint(x1, y1, z1)
        i2 = mesh3d.addgetPoint(x2, y2, z2)
        seg_id = mesh3d.addgetsegment(mesh3d.points(i1), mesh3d.points(i2), 0)

    End Sub
    ''' <summary>
    ''' Nodes are appended to LoadNodes and Leq without clearing them first, so each call adds to
    ''' what earlier calls stored.
    ''' </summary>
    Sub FindSlabNodes(ByRef slabNodes As List(Of FEnode3D))
        For i As Integer = 0 To slabNodes.Count - 1
            If Line.isInLineSegment(slabNodes(i).x, slabNodes(i).y, slabNodes(i).z) Then
                LoadNodes.Add(slabNodes(i))
            End If
        Next

        NodeSortBydistance(x1, y1, z1, LoadNodes, False)

        adjustLeq()
    End Sub

    ''' <summary>
    ''' Insertion sort by Euclidean distance from (xo, yo, zo), done on freshly constructed copies.
    ''' Because nodelist is ByRef, the caller's list variable is replaced by the sorted copy list
    ''' and no longer holds the original node objects. Example: distances 3, 1, 2 come out as 1, 2,
    ''' 3.
    ''' </summary>
    Public Sub NodeSortBydistance(ByRef xo As Double, ByRef yo As Double, ByRef zo As Double, ByRef nodelist As List(Of FEnode3D), ByRef keepIds As Boolean)
        Dim sortedArray As New List(Of FEnode3D)
        For i As Integer = 0 To nodelist.Count - 1
            sortedArray.Add(New FEnode3D(nodelist(i).id, nodelist(i).x, nodelist(i).y, nodelist(i).z, nodelist(i).Ndof))
        Next

        'select node from 2->N
        Dim D As Double
        Dim j, xid As Integer
        Dim xx, yy, zz As Double
        For k As Integer = 1 To sortedArray.Count - 1
            D = Math.Sqrt((sortedArray(k).y - yo) ^ 2 + (sortedArray(k).x - xo) ^ 2 + (sortedArray(k).z - zo) ^ 2)
            ' With keepIds the ids stay in their original slots while the coordinates move. Only
            ' when it is False does each id travel with its coordinates.
            If Not keepIds Then xid = sortedArray(k).id
            xx = sortedArray(k).x
            yy = sortedArray(k).y
            zz = sortedArray(k).z
            ' Shifts farther nodes up one slot until one no farther than D is found. If none is
            ' found, the loop ends with j = -1 and the node goes to slot 0.
            For j = k - 1 To 0 Step -1
                If Math.Sqrt((sortedArray(j).y - yo) ^ 2 + (sortedArray(j).x - xo) ^ 2 + (sortedArray(j).z - zo) ^ 2) <= D Then
                    Exit For
                End If
                sortedArray(j + 1).y = sortedArray(j).y
                If Not keepIds Then sortedArray(j + 1).id = sortedArray(j).id
                sortedArray(j + 1).x = sortedArray(j).x
                sortedArray(j + 1).z = sortedArray(j).z

            Next
            sortedArray(j + 1).y = yy
            sortedArray(j + 1).x = xx
            sortedArray(j + 1).z = zz
            If Not keepIds Then sortedArray(j + 1).id = xid

        Next
        nodelist = sortedArray
    End Sub

    ''' <summary>
    ''' Each node gets half the distance to each neighbour, and each end node gets only one half, so
    ''' the lengths add up to the first-to-last node span. Example: nodes at 0, 1 and 3 along the
    ''' line give 0.5, 1.5 and 1.0. Fewer than two nodes leave Leq empty.
    ''' </summary>
    Public Sub adjustLeq()
        If Me.LoadNodes.Count >= 2 Then
            Me.Leq.Add(NodeDist(Me.LoadNodes(0), Me.LoadNodes(1)) / 2.0#)
            For i = 1 To Me.LoadNodes.Count - 2
                Me.Leq.Add(NodeDist(Me.LoadNodes(i), Me.LoadNodes(i - 1)) / 2.0# + NodeDist(Me.LoadNodes(i), Me.LoadNodes(i + 1)) / 2.0#)
            Next
            Me.Leq.Add(NodeDist(Me.LoadNodes(Me.LoadNodes.Count - 1), Me.LoadNodes(Me.LoadNodes.Count - 2)) / 2.0#)
        End If
    End Sub
    Public Function NodeDist(ByRef n1 As FEnode3D, ByRef n2 As FEnode3D) As Double
        Return Math.Sqrt((n1.x - n2.x) ^ 2 + (n1.y - n2.y) ^ 2 + (n1.z - n2.z) ^ 2)
    End Function
    Public Sub record(ByRef outputfile As System.IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        ' Nothing is written when structures are disabled or the load is off in this stage.
        If disablestruct = True Or Me.isActive(stg) = False Then Exit Sub

        For i = 0 To Me.LoadNodes.Count - 1
            ' Each line holds pointload, the node id, then the three forces and three moments,
            ' each being the intensity times Leq(i). For example, qz = -10 and Leq = 1.5 give -15.
            outputfile.WriteLine("pointload " + CStr(Me.LoadNodes(i).id) + " " + CStr(Me.qx(stg) * Me.Leq(i)) + " " + CStr(Me.qy(stg) * Me.Leq(i)) + " " + CStr(Me.qz(stg) * Me.Leq(i)) + " " + CStr(Me.mx(stg) * Me.Leq(i)) + " " + CStr(Me.my(stg) * Me.Leq(i)) + " " + CStr(Me.mz(stg) * Me.Leq(i)))
        Next
    End Sub
    Public Sub updateGraphics(ByRef Arrow_t As Double, ByRef scale_trap As Double, ByRef stg As Integer, ByRef color As Color)
        Dim g1 As GraphicsObjectInt
        Dim g2 As GraphicsObjectInt
        Dim g3 As GraphicsObjectInt
        ' color is ByRef, so an inactive stage also turns the caller's variable dark slate gray.
        If Me.isActive(stg) = False Then
            color = Color.DarkSlateGray
        End If



        Me.graphicObjects3D.Clear()
        If Not (Me.qx(stg) = 0.0# And Me.qy(stg) = 0.0# And Me.qz(stg) = 0.0#) Then
            'traction vector
            g1 = New GraphicsObjectInt
            ' An arrow sits at each endpoint, raised 0.1 in z, pointing along q with a length of
            ' scale_trap times the magnitude of q.
            g1.createArrow(New Single() {Me.x1, Me.y1, 0.1 + Me.z1}, New Single() {Me.qx(stg), Me.qy(stg), Me.qz(stg)}, Arrow_t, scale_trap * Math.Sqrt(Me.qx(stg) ^ 2 + Me.qy(stg) ^ 2 + Me.qz(stg) ^ 2), color)
            Me.graphicObjects3D.Add(g1)
            g2 = New GraphicsObjectInt
            g2.createArrow(New Single() {Me.x2, Me.y2, 0.1 + Me.z2}, New Single() {Me.qx(stg), Me.qy(stg), Me.qz(stg)}, Arrow_t, scale_trap * Math.Sqrt(Me.qx(stg) ^ 2 + Me.qy(stg) ^ 2 + Me.qz(stg) ^ 2), color)
            Me.graphicObjects3D.Add(g2)
            g3 = New GraphicsObjectInt
            ' The outline joins both endpoints to points offset back by q times scale_trap,
            ' drawing the load as a band behind the line.
            g3.createPerimeter(New Double() {Me.x1 - Me.qx(stg) * scale_trap, Me.x2 - Me.qx(stg) * scale_trap, Me.x2, Me.x1}, New Double() {Me.y1 - Me.qy(stg) * scale_trap, Me.y2 - Me.qy(stg) * scale_trap, Me.y2, Me.y1}, New Double() {Me.z1 - Me.qz(stg) * scale_trap + 0.1, Me.z2 - Me.qz(stg) * scale_trap + 0.1, Me.z2 + 0.1, Me.z1 + 0.1}, color)
            Me.graphicObjects3D.Add(g3)
        End If


        If Not (Me.mx(stg) = 0.0# And Me.my(stg) = 0.0# And Me.mz(stg) = 0.0#) Then
            Dim g1m As New GraphicsObjectInt
            g1m.createArrow(New Single() {Me.x1, Me.y1, 0.1 + Me.z1}, New Single() {Me.mx(stg), Me.my(stg), Me.mz(stg)}, Arrow_t, scale_trap * Math.Sqrt(Me.mx(stg) ^ 2 + Me.my(stg) ^ 2 + Me.mz(stg) ^ 2), color)
            Me.graphicObjects3D.Add(g1m)

            Dim g1mp As New GraphicsObjectInt
            ' mnorm cannot be zero here, because the enclosing test excludes an all-zero moment.
            Dim mnorm = Math.Sqrt(Me.mx(stg) ^ 2 + Me.my(stg) ^ 2 + Me.mz(stg) ^ 2)
            Dim pos = New Double() {Me.mx(stg) / mnorm, Me.my(stg) / mnorm, Me.mz(stg) / mnorm}
            ' A second arrow, set back by Arrow_t along the unit moment direction, gives each
            ' endpoint two arrows in a row.
            g1mp.createArrow(New Single() {Me.x1 - Arrow_t * pos(0), Me.y1 - Arrow_t * pos(1), 0.1 + Me.z1 - Arrow_t * pos(2)}, New Single() {Me.mx(stg), Me.my(stg), Me.mz(stg)}, Arrow_t, scale_trap * Math.Sqrt(Me.mx(stg) ^ 2 + Me.my(stg) ^ 2 + Me.mz(stg) ^ 2), color)
            Me.graphicObjects3D.Add(g1mp)

            Dim g2m As New GraphicsObjectInt
            g2m.createArrow(New Single() {Me.x2, Me.y2, 0.1 + Me.z2}, New Single() {Me.mx(stg), Me.my(stg), Me.mz(stg)}, Arrow_t, scale_trap * Math.Sqrt(Me.mx(stg) ^ 2 + Me.my(stg) ^ 2 + Me.mz(stg) ^ 2), color)
            Me.graphicObjects3D.Add(g2m)

            Dim g2mp As New GraphicsObjectInt
            g2mp.createArrow(New Single() {Me.x2 - Arrow_t * pos(0), Me.y2 - Arrow_t * pos(1), 0.1 + Me.z2 - Arrow_t * pos(2)}, New Single() {Me.mx(stg), Me.my(stg), Me.mz(stg)}, Arrow_t, scale_trap * Math.Sqrt(Me.mx(stg) ^ 2 + Me.my(stg) ^ 2 + Me.mz(stg) ^ 2), color)
            Me.graphicObjects3D.Add(g2mp)


            Dim g3m As New GraphicsObjectInt
            g3m.createPerimeter(New Double() {Me.x1 - Me.mx(stg) * scale_trap, Me.x2 - Me.mx(stg) * scale_trap, Me.x2, Me.x1}, New Double() {Me.y1 - Me.my(stg) * scale_trap, Me.y2 - Me.my(stg) * scale_trap, Me.y2, Me.y1}, New Double() {Me.z1 - Me.mz(stg) * scale_trap + 0.1, Me.z2 - Me.mz(stg) * scale_trap + 0.1, Me.z2 + 0.1, Me.z1 + 0.1}, color)
            Me.graphicObjects3D.Add(g3m)
        End If
    End Sub
    Public Sub renderGraphics()
        For i As Integer = 0 To Me.graphicObjects3D.Count - 1
            Me.graphicObjects3D(i).drawWire()
            Me.graphicObjects3D(i).drawGraphics()


        Next

    End Sub
    Public Function getMaxLoad() As Double
        Dim qmax As Double = 0.0#

        ' Returns the largest force or moment magnitude over all stages, or 0 if there are none.
        ' Both loops take their bound from qz, so the moment arrays must be at least as long.
        For i As Integer = 0 To Me.qz.GetUpperBound(0)
            qmax = Math.Max(qmax, Math.Sqrt(Me.qx(i) ^ 2 + Me.qy(i) ^ 2 + Me.qz(i) ^ 2))
        Next
        For i As Integer = 0 To Me.qz.GetUpperBound(0)
            qmax = Math.Max(qmax, Math.Sqrt(Me.mx(i) ^ 2 + Me.my(i) ^ 2 + Me.mz(i) ^ 2))
        Next
        Return qmax
    End Function
End Class
