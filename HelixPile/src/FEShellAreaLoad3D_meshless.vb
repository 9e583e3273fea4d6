' Turns a traction that varies linearly over one triangular shell element into equivalent forces
' at its three nodes, writes them as point loads and draws the traction. The constructor does all
' the integration once, from the corner tractions Q1, Q2, Q3 and the element's area, and stores
' the results in the P fields. record only prints those stored values, and it skips the output
' when the structure is disabled or the stage is inactive. updateGraphics must run before
' renderGraphics, because renderGraphics reads the list that updateGraphics fills and draws its
' last two entries as outlines only.
Imports DeepExLinkCsharp

Public Class FEShellAreaLoad3D_meshless
    Public Q1(2), Q2(2), Q3(2) As Double
    Public P1x, P1y, P1z, P2x, P2y, P2z, P3x, P3y, P3z As Double
    Public loadElement As FElinearTriangle3D
    Public isActive As Boolean()
    ''' <summary>
    ''' ksiV and htaV are the (ksi, hta) coordinates of three interior sample points. Each point
    ''' gets the same weight, area/3, in the constructor's sum.
    ''' </summary>
    Private ksiV() As Double = {1.0 / 6.0, 1.0 / 6.0, 2.0 / 3.0}
    Private htaV() As Double = {2.0 / 3.0, 1.0 / 6.0, 1.0 / 6.0}
    'graphicPoints 
    Private graphicObjects3D As List(Of GraphicsObjectInt)
    Public Sub New(ByRef Q1 As Double(), ByRef Q2 As Double(), ByRef Q3 As Double(), ByRef isactive As Boolean(), ByRef loadElement As FElinearTriangle3D)
        graphicObjects3D = New List(Of GraphicsObjectInt)
        Me.isActive = isactive
        Me.loadElement = loadElement
        ' Array assignment keeps the caller's arrays, not copies. Later edits to them change the
        ' graphics and getMaxLoad, but not the P values already computed here.
        Me.Q1 = Q1
        Me.Q2 = Q2
        Me.Q3 = Q3
        ' At each sample point, N1..N3 interpolate the traction, and node i receives N_i times
        ' that traction times area/3. For example, with all Q = (0,0,-10) and area 3, N1 is 1/6,
        ' 2/3 and 1/6 over the three points, which sum to 1. So P1z = -10, one third of the total
        ' -30.
        For j = 0 To 2
            Dim N1, N2, N3 As Double
            N1 = 1 - ksiV(j) - htaV(j)
            N2 = ksiV(j)
            N3 = htaV(j)
            Dim qx, qy, qz As Double
            qx = Q1(0) * N1 + Q2(0) * N2 + Q3(0) * N3
            qy = Q1(1) * N1 + Q2(1) * N2 + Q3(1) * N3
            qz = Q1(2) * N1 + Q2(2) * N2 + Q3(2) * N3
            ' The P fields start at zero only on construction, so this accumulation happens
            ' exactly once per object.
            P1x += N1 * qx * loadElement.area / 3
            P1y += N1 * qy * loadElement.area / 3
            P1z += N1 * qz * loadElement.area / 3
            P2x += N2 * qx * loadElement.area / 3
            P2y += N2 * qy * loadElement.area / 3
            P2z += N2 * qz * loadElement.area / 3
            P3x += N3 * qx * loadElement.area / 3
            P3y += N3 * qy * loadElement.area / 3
            P3z += N3 * qz * loadElement.area / 3
        Next

    End Sub
    'public functions
    Public Sub record(ByRef outputfile As System.IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        ' isActive is indexed by stage, so stg must lie within its bounds.
        If disablestruct = True Or Not isActive(stg) Then Exit Sub
        ' Each line gives the node id, three force components and three zero moments.
        outputfile.WriteLine("pointload " & loadElement.N1.id & " " & P1x & " " & P1y & " " & P1z & " " & 0 & " " & 0 & " " & 0)
        outputfile.WriteLine("pointload " & loadElement.N2.id & " " & P2x & " " & P2y & " " & P2z & " " & 0 & " " & 0 & " " & 0)
        outputfile.WriteLine("pointload " & loadElement.N3.id & " " & P3x & " " & P3y & " " & P3z & " " & 0 & " " & 0 & " " & 0)

    End Sub
    Public Sub updateGraphics(ByRef Arrow_t As Double, ByRef scale_trap As Double, ByRef stg As Integer, ByRef color As Color)
        ' color is ByRef, so the grey also replaces the caller's variable.
        If isActive(stg) = False Then color = Color.DarkSlateGray
        graphicObjects3D.Clear()
        'arrows
        Dim gr As GraphicsObjectInt = New GraphicsObjectInt
        ' Draws one arrow per corner node along that corner's traction, with a length of
        ' scale_trap times the traction's magnitude.
        gr.createArrow({loadElement.N1.x, loadElement.N1.y, loadElement.N1.z}, {Q1(0), Q1(1), Q1(2)}, Arrow_t, scale_trap * Math.Sqrt(Math.Pow(Q1(0), 2) +
                    Math.Pow(Q1(1), 2) + Math.Pow(Q1(2), 2)), color)
        graphicObjects3D.Add(gr)

        Dim gr2 As GraphicsObjectInt = New GraphicsObjectInt
        gr2.createArrow({loadElement.N2.x, loadElement.N2.y, loadElement.N2.z}, {Q2(0), Q2(1), Q2(2)}, Arrow_t, scale_trap * Math.Sqrt(Math.Pow(Q2(0), 2) +
                    Math.Pow(Q2(1), 2) + Math.Pow(Q2(2), 2)), color)
        graphicObjects3D.Add(gr2)

        Dim gr3 As GraphicsObjectInt = New GraphicsObjectInt
        gr3.createArrow({loadElement.N3.x, loadElement.N3.y, loadElement.N3.z}, {Q3(0), Q3(1), Q3(2)}, Arrow_t, scale_trap * Math.Sqrt(Math.Pow(Q3(0), 2) +
                    Math.Pow(Q3(1), 2) + Math.Pow(Q3(2), 2)), color)
        graphicObjects3D.Add(gr3)

        Dim gr4 As GraphicsObjectInt = New GraphicsObjectInt
        ' Draws an outline through the corners, each shifted against its own traction by
        ' scale_trap.
        gr4.createPerimeter({loadElement.N1.x - Q1(0) * scale_trap, loadElement.N2.x - Q2(0) * scale_trap, loadElement.N3.x - Q3(0) * scale_trap}, {loadElement.N1.y - Q1(1) * scale_trap, loadElement.N2.y - Q2(1) * scale_trap, loadElement.N3.y - Q3(1) * scale_trap}, {loadElement.N1.z - Q1(2) * scale_trap, loadElement.N2.z - Q2(2) * scale_trap, loadElement.N3.z - Q3(2) * scale_trap}, color)
        graphicObjects3D.Add(gr4)

        Dim gr5 As GraphicsObjectInt = New GraphicsObjectInt
        ' Draws an outline of the element itself.
        gr5.createPerimeter({loadElement.N1.x, loadElement.N2.x, loadElement.N3.x}, {loadElement.N1.y, loadElement.N2.y, loadElement.N3.y}, {loadElement.N1.z, loadElement.N2.z, loadElement.N3.z}, color)
        graphicObjects3D.Add(gr5)

    End Sub
    Public Sub renderGraphics()
        ' Stops before the last two entries, the two outlines, which get wires only. The list must
        ' already hold them from updateGraphics.
        For i = 0 To graphicObjects3D.Count - 3
            graphicObjects3D(i).drawWire()
            graphicObjects3D(i).drawGraphics()
        Next
        graphicObjects3D(graphicObjects3D.Count - 2).drawWire()
        graphicObjects3D(graphicObjects3D.Count - 1).drawWire()
    End Sub
    Public Function getMaxLoad() As Double
        ' Returns the largest corner traction magnitude, with 0 as a floor. For example, Q1 =
        ' (3,4,0) gives 5 unless Q2 or Q3 is larger.
        Return Math.Max(Math.Max(Math.Max(0, Math.Sqrt(Math.Pow(Q1(0), 2) + Math.Pow(Q1(1), 2) + Math.Pow(Q1(2), 2))), Math.Sqrt(Math.Pow(Q2(0), 2) + Math.Pow(Q2(1), 2) + Math.Pow(Q2(2), 2))), Math.Sqrt(Math.Pow(Q3(0), 2) + Math.Pow(Q3(1), 2) + Math.Pow(Q3(2), 2)))
    End Function
End Class
