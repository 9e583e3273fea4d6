''' <summary>
''' Provides two records used in mesh building. meshArcSegment groups three mesh nodes with an
''' active flag, an id and an angle. MeshFieldedge stores a near and far mesh size and a near and
''' far distance. It also holds either a list of edge ids or the two corners of a box. It writes
''' these as a Distance field followed by a Threshold field, in Gmsh script syntax, to a writer
''' passed in. recordField uses the edge list and recordFieldOpenCascade uses the corners.
''' </summary>
Public Class meshArcSegment
    Public n1 As MeshNode
    Public n2 As MeshNode
    Public n3 As MeshNode
    Public Active As Boolean = True
Public id As Integer
    Public angle As Double
Public Sub New(ByVal n1 As MeshNode, ByVal n2 As MeshNode, ByVal n3 As MeshNode)
        Me.n1 = n1
        Me.n2 = n2
        Me.n3 = n3
    End Sub
End Class
Public Class MeshFieldedge
    Dim meshSizeNear As Double
    Dim meshSizeFar As Double
    Dim Lnear As Double
    Dim Lfar As Double
    Dim id As Integer
    Dim edgeIds As New List(Of Integer)
    Dim xi As Double
    Dim yi As Double
    Dim zi As Double
    Dim xf As Double
    Dim yf As Double
    Dim zf As Double
    ''' <summary>
    ''' Keeps the caller's list object itself, not a copy, so later changes to that list appear in
    ''' recordField output.
    ''' </summary>
    Public Sub New(ByVal id As Integer, ByRef edgelist As List(Of Integer), ByVal meshnear As Double, ByVal meshfar As Double, ByVal Lnear As Double, ByVal Lfar As Double)
        meshSizeNear = meshnear
        meshSizeFar = meshfar
        Me.Lnear = Lnear
        Me.Lfar = Lfar
        Me.id = id
        Me.edgeIds = edgelist
    End Sub
    ''' <summary>
    ''' Leaves edgeIds as an empty list, so recordField would throw at Item(0) for objects built
    ''' this way.
    ''' </summary>
    Public Sub New(ByVal id As Integer, ByRef xi As Double, ByRef yi As Double, ByRef zi As Double, ByRef xf As Double, ByRef yf As Double, ByRef zf As Double, ByVal meshnear As Double, ByVal meshfar As Double, ByVal Lnear As Double, ByVal Lfar As Double)
        meshSizeNear = meshnear
        meshSizeFar = meshfar
        Me.Lnear = Lnear
        Me.Lfar = Lfar
        Me.id = id
        Me.xi = xi
        Me.yi = yi
        Me.zi = zi
        Me.xf = xf
        Me.yf = yf
        Me.zf = zf
    End Sub
    Public Sub recordField(ByVal outputfile)
        ' Builds a comma-separated id string, e.g. {4, 7, 9} gives "4,7,9"; an empty list throws
        ' here.
        Dim Liststring As String = edgeIds.Item(0)
        For i = 1 To edgeIds.Count - 1
            Liststring = Liststring & "," & edgeIds.Item(i)
        Next
        ' Each id owns the field pair 2*id-1 and 2*id, e.g. id 3 writes Field[5] and Field[6], so
        ' ids must start at 1 and be distinct or fields overwrite each other.
        outputfile.WriteLine("Field[" & (2 * (id - 1) + 1) & "] = Distance;")
        outputfile.WriteLine("Field[" & (2 * (id - 1) + 1) & "].NNodesByEdge = 100;")
        outputfile.WriteLine("Field[" & (2 * (id - 1) + 1) & "].EdgesList = {" & Liststring & "};")

        outputfile.WriteLine("Field[" & (2 * (id - 1) + 2) & "] = Threshold;")
        ' The Threshold reads distances from its paired Distance field and grades size from LcMin
        ' inside DistMin to LcMax beyond DistMax.
        outputfile.WriteLine("Field[" & (2 * (id - 1) + 2) & "].IField = " & (2 * (id - 1) + 1) & ";")
        ' Invariant culture keeps a dot as the decimal separator whatever the machine's locale.
        outputfile.WriteLine("Field[" & (2 * (id - 1) + 2) & "].LcMin = " & meshSizeNear.ToString(System.Globalization.CultureInfo.InvariantCulture) & ";")
        outputfile.WriteLine("Field[" & (2 * (id - 1) + 2) & "].LcMax = " & meshSizeFar.ToString(System.Globalization.CultureInfo.InvariantCulture) & ";")
        outputfile.WriteLine("Field[" & (2 * (id - 1) + 2) & "].DistMin = " & Lnear.ToString(System.Globalization.CultureInfo.InvariantCulture) & ";")
        outputfile.WriteLine("Field[" & (2 * (id - 1) + 2) & "].DistMax = " & Lfar.ToString(System.Globalization.CultureInfo.InvariantCulture) & ";")

    End Sub
    Public Sub recordFieldOpenCascade(ByVal outputfile)
        Dim inv As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        ' Selects curves inside the box from (xi, yi, zi) to (xf, yf, zf), widened by eps on each
        ' side; the script must define eps before this line.
        outputfile.WriteLine("c" & id & "() = Curve In BoundingBox{" & xi.ToString(inv) & "-eps, " & yi.ToString(inv) & "-eps, " & zi.ToString(inv) & "-eps," & xf.ToString(inv) & "+eps, " & yf.ToString(inv) & "+eps, " & zf.ToString(inv) & "+eps};")
        outputfile.WriteLine("Field[" & (2 * (id - 1) + 1) & "] = Distance;")
        outputfile.WriteLine("Field[" & (2 * (id - 1) + 1) & "].NNodesByEdge = 100;")
        outputfile.WriteLine("Field[" & (2 * (id - 1) + 1) & "].EdgesList = { c" & id & "()};")

        outputfile.WriteLine("Field[" & (2 * (id - 1) + 2) & "] = Threshold;")
        outputfile.WriteLine("Field[" & (2 * (id - 1) + 2) & "].IField = " & (2 * (id - 1) + 1) & ";")
        outputfile.WriteLine("Field[" & (2 * (id - 1) + 2) & "].LcMin = " & meshSizeNear.ToString(inv) & ";")
        outputfile.WriteLine("Field[" & (2 * (id - 1) + 2) & "].LcMax = " & meshSizeFar.ToString(inv) & ";")
        outputfile.WriteLine("Field[" & (2 * (id - 1) + 2) & "].DistMin = " & Lnear.ToString(inv) & ";")
        outputfile.WriteLine("Field[" & (2 * (id - 1) + 2) & "].DistMax = " & Lfar.ToString(inv) & ";")
    End Sub
End Class
