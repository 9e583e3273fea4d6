''' <summary>
''' Represents a six-node quadratic triangle element carrying its material, body loads and
''' permeabilities, and writes it as space-separated text records. The constructor derives mass from
''' the vertical load wy using gravity for the project's unit system. getXYgp maps one of three
''' integration points through the quadratic shape functions to global coordinates, with N1–N3
''' acting as corners and N4–N6 as mid-side nodes.
''' </summary>
Public Class FEquadTriangle
    Public N1, N2, N3, N4, N5, N6 As FENode
    Public wx, wy As Double
    Public matId As Integer
    Public eleId As Integer
    Public xc, yc As Double
    Public Kx, Ky As Double
    Public mass As Double
    Public active As Boolean = True
    Public KoNC As Double
    Public Sub New(eleid, N1, N2, N3, N4, N5, N6, xc, yc, matid, wx, wy, kx, ky)
        Me.eleId = CInt(eleid)
        Me.N1 = CType(N1, FENode)
        Me.N2 = CType(N2, FENode)
        Me.N3 = CType(N3, FENode)
        Me.N4 = CType(N4, FENode)
        Me.N5 = CType(N5, FENode)
        Me.N6 = CType(N6, FENode)
        Me.xc = xc
        Me.yc = yc
        Me.matId = CInt(matid)
        Me.wx = wx
        Me.wy = wy
        Me.Kx = kx
        Me.Ky = ky
        If Project3D.GeneralInfo.UnitSystem = unitSistemas.English Then
            ' Dividing the negated wy by gravity turns a downward load into positive mass, e.g. wy
            ' = -64.3536 gives mass 2.
            mass = -wy / 32.1768
        Else
            mass = -wy / 9.81
        End If
    End Sub
    Public Function copyme() As FEquadTriangle
        ' Nodes are copied through copyme and mass is recomputed from wy, while active returns to
        ' True and KoNC to 0.
        Return New FEquadTriangle(eleId, N1.copyme(), N2.copyme(), N3.copyme(), N4.copyme(), N5.copyme(), N6.copyme(), xc, yc, matId, wx, wy, Kx, Ky)
    End Function
    Public Sub getXYgp(ByRef i As Double, ByRef xgp As Double, ByRef ygp As Double)
        ' These are the natural coordinates of the three-point rule; i must round to 0, 1 or 2, or
        ' the array index throws.
        Dim natx = {1 / 6, 1 / 6, 2 / 3}
        Dim naty = {2 / 3, 1 / 6, 1 / 6}
        Dim N(5) As Double
        Dim nat1, nat2 As Double
        nat1 = natx(CInt(i))
        nat2 = naty(CInt(i))
        ' The six weights sum to 1; at point 2 (2/3, 1/6) they are -1/9, 2/9, -1/9, 4/9, 4/9, 1/9.
        N = {(1 - nat1 - nat2) * (1 - 2 * nat1 - 2 * nat2),
            nat1 * (2 * nat1 - 1),
            nat2 * (2 * nat2 - 1),
            4 * nat1 * (1 - nat1 - nat2),
            4 * nat1 * nat2,
            4 * nat2 * (1 - nat1 - nat2)}
        xgp = N(0) * N1.x + N(1) * N2.x + N(2) * N3.x + N(3) * N4.x + N(4) * N5.x + N(5) * N6.x

        ygp = N(0) * N1.y + N(1) * N2.y + N(2) * N3.y + N(3) * N4.y + N(4) * N5.y + N(5) * N6.y
    End Sub
    Public Sub record(outputfile)
        outputfile.WriteLine("TriangleQuad " & N1.id & " " & N2.id & " " & N3.id & " " & N4.id & " " & N5.id & " " & N6.id & " " &
                          matId & " " & Kx & " " & Ky & " " & mass)
    End Sub

    Public Sub recordBodyLoadCrossed(outputfile, wxtrian, wxtrap, wytrian, wytrap, r1, r2, r3)
        outputfile.WriteLine("BodyLoad " & eleId & " " & wxtrian & " " & wxtrap & " " & wytrian & " " & wytrap & " " & r1 & " " & r2 & " " & r3)
    End Sub

    Public Sub recordBodyLoadnew(ByVal outputFile)
        outputFile.WriteLine("BodyLoad " & eleId & " " & wx & " " & wy)
    End Sub

    Public Sub recordBodyEQ(outputFile, ax, ay)
        ' Accelerations scale the magnitude of wy, so ax = 0.1 with wy = -20 writes 2.
        outputFile.WriteLine("BodyLoad " & eleId & " " & ax * Math.Abs(wy) & " " & ay * Math.Abs(wy))
    End Sub

    ''' <summary>
    ''' Only corner nodes are reachable; indices 3–5 or any other value give Nothing.
    ''' </summary>
    Public Function getNode(i)
        If i = 0 Then
            Return N1
        ElseIf i = 1 Then
            Return N2
        ElseIf i = 2 Then
            Return N3
        End If
        Return Nothing
    End Function
End Class
