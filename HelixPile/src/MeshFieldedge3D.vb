''' <summary>
''' Writes a pair of Gmsh size fields that refine the mesh near curves. The first field is a
''' Distance field to those curves, and the second is a Threshold field that turns that distance
''' into an element size. The first constructor suits recordField, which takes the curves from a
''' list of edge ids. The second suits recordFieldOpenCascade, which picks the curves inside the box
''' spanned by two endpoints.
''' </summary>
Public Class MeshFieldedge3D
    Dim meshNear As Double
    Dim meshFar As Double
    Dim Lnear As Double
    Dim Lfar As Double
    Dim id As Integer
    Dim edgeList As New List(Of Integer)
    Private xi As Double
    Private yi As Double
    Private zi As Double
    Private xf As Double
    Private yf As Double
    Private zf As Double

    ''' <summary>
    ''' Keeps the caller's list instance, not a copy; the endpoint fields stay zero.
    ''' </summary>
    Public Sub New(ByVal id As Integer, ByRef edgelist As List(Of Integer), ByVal meshnear As Double, ByVal meshfar As Double, ByVal Lnear As Double, ByVal Lfar As Double)
        Me.meshNear = meshnear
        Me.meshFar = meshfar
        Me.Lnear = Lnear
        Me.Lfar = Lfar
        Me.id = id
        Me.edgeList = edgelist
    End Sub
    ''' <summary>
    ''' edgeList stays an empty list here, so this object is only usable with
    ''' recordFieldOpenCascade.
    ''' </summary>
    Public Sub New(ByVal id As Integer, ByRef xi As Double, ByRef yi As Double, ByRef zi As Double, ByRef xf As Double, ByRef yf As Double, ByRef zf As Double, ByVal meshnear As Double, ByVal meshfar As Double, ByVal Lnear As Double, ByVal Lfar As Double)
        Me.meshNear = meshnear
        Me.meshFar = meshfar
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

    ''' <summary>
    ''' Needs at least one edge id; an empty edgeList makes edgeList(0) throw
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Sub recordField(ByVal outputfile)

        ' Builds a comma-separated id list, for example {3, 7, 9} gives "3,7,9".
        Dim list As String = edgeList(0)
        For i As Integer = 1 To edgeList.Count - 1
            list = list & "," & edgeList(i)
        Next

        Dim inv As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        ' Each id owns field numbers 2*(id-1)+1 and +2, for example id 1 gives 1 and 2 and id 3
        ' gives 5 and 6, so ids counted from 1 never collide.
        outputfile.WriteLine("Field[" & 2 * (id - 1) + 1 & "] = Distance;")
        outputfile.WriteLine("Field[" & 2 * (id - 1) + 1 & "].NNodesByEdge = 100;")
        outputfile.WriteLine("Field[" & 2 * (id - 1) + 1 & "].EdgesList = {" & list & "};")

        ' Gmsh Threshold gives size LcMin up to distance DistMin and LcMax beyond DistMax,
        ' interpolating between.
        outputfile.WriteLine("Field[" & 2 * (id - 1) + 2 & "] = Threshold;")
        ' IField ties this threshold to the Distance field written just above.
        outputfile.WriteLine("Field[" & 2 * (id - 1) + 2 & "].IField = " & 2 * (id - 1) + 1 & ";")
        outputfile.WriteLine("Field[" & 2 * (id - 1) + 2 & "].LcMin = " & meshNear.ToString(inv) & ";")
        outputfile.WriteLine("Field[" & 2 * (id - 1) + 2 & "].LcMax = " & meshFar.ToString(inv) & ";")
        outputfile.WriteLine("Field[" & 2 * (id - 1) + 2 & "].DistMin = " & Lnear.ToString(inv) & ";")
        outputfile.WriteLine("Field[" & 2 * (id - 1) + 2 & "].DistMax = " & Lfar.ToString(inv) & ";")
    End Sub

    Sub recordFieldOpenCascade(ByVal outputfile)

        Dim inv As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        ' Selects curves lying in the endpoints' bounding box, padded by eps, into list c<id>();
        ' the script must define eps before this line.
        outputfile.WriteLine("c" & id & "() = Curve In BoundingBox{" & Math.Min(xi, xf).ToString(inv) & "-eps, " & Math.Min(yi, yf).ToString(inv) & "-eps, " & Math.Min(zi, zf).ToString(inv) & "-eps," & Math.Max(xi, xf).ToString(inv) & "+eps, " & Math.Max(yi, yf).ToString(inv) & "+eps, " & Math.Max(zi, zf).ToString(inv) & "+eps};")

        outputfile.WriteLine("Field[" & 2 * (id - 1) + 1 & "] = Distance;")
        outputfile.WriteLine("Field[" & 2 * (id - 1) + 1 & "].NNodesByEdge = 100;")
        outputfile.WriteLine("Field[" & 2 * (id - 1) + 1 & "].EdgesList = { c" & id & "()};")

        outputfile.WriteLine("Field[" & 2 * (id - 1) + 2 & "] = Threshold;")
        outputfile.WriteLine("Field[" & 2 * (id - 1) + 2 & "].IField = " & 2 * (id - 1) + 1 & ";")
        outputfile.WriteLine("Field[" & 2 * (id - 1) + 2 & "].LcMin = " & meshNear.ToString(inv) & ";")
        outputfile.WriteLine("Field[" & 2 * (id - 1) + 2 & "].LcMax = " & meshFar.ToString(inv) & ";")
        outputfile.WriteLine("Field[" & 2 * (id - 1) + 2 & "].DistMin = " & Lnear.ToString(inv) & ";")
        outputfile.WriteLine("Field[" & 2 * (id - 1) + 2 & "].DistMax = " & Lfar.ToString(inv) & ";")
    End Sub

End Class
