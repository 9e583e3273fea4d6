''' <summary>
''' Writes a Gmsh MathEval size field whose value grows with the squared distance from the point
''' (xo,yo,zo), starting at lnear at that point.
''' </summary>
Public Class MeshFieldFval
    Dim id As Integer
    Dim xo As Double
    Dim yo As Double
    Dim zo As Double
    Dim lnear As Double
    Dim lfar As Double
    Dim n As Double = 1.0
    Dim c As Double = 1.0
    Dim distance As Double

    Public Sub New(ByVal id As Integer, ByVal xo As Double, ByVal yo As Double, ByVal zo As Double, ByVal lnear As Double, ByVal lfar As Double, ByVal distance As Double)
        Me.id = id
        Me.xo = xo
        Me.yo = yo
        Me.zo = zo
        Me.lnear = lnear
        Me.lfar = lfar
        ' Example: lnear 0.1, lfar 1.1, distance 2 gives c = 0.5; distance 0 makes c infinite or
        ' NaN.
        Me.c = (lfar - lnear) / distance
    End Sub

    Sub recordField(ByVal i, ByVal outputfile)
        outputfile.WriteLine(" Field[" & i & "] = MathEval;")
        Dim inv As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        ' With n = 1 the expression is c*r² + lnear, so it reaches lfar where r² equals distance,
        ' not where r does.
        outputfile.WriteLine(" Field[" & i & "].F =" & """" & c.ToString(inv) & "*((x - (" & xo.ToString(inv) & ")) ^ 2 + (y - (" & yo.ToString(inv) & ")) ^ 2 + (z - (" & zo.ToString(inv) & ")) ^ 2) ^ " & n.ToString(inv) & " +" & lnear.ToString(inv) & """" & ";")
    End Sub


End Class
