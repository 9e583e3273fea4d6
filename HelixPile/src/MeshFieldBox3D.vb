''' <summary>
''' Describes a Gmsh Box size field: elements inside the axis-aligned box from (xmin,ymin,zmin) to
''' (xmax,ymax,zmax) get size meshIn and those outside get meshOut.
''' </summary>
Public Class MeshFieldBox3D
    Dim id As Integer
    Dim meshIn As Double
    Dim meshOut As Double
    Dim xmin As Double
    Dim ymin As Double
    Dim zmin As Double
    Dim xmax As Double
    Dim ymax As Double
    Dim zmax As Double

    Public Sub New(ByVal meshin As Double, ByVal meshout As Double, ByVal xmin As Double, ByVal ymin As Double, ByVal zmin As Double, ByVal xmax As Double, ByVal ymax As Double, ByVal zmax As Double)
        Me.meshIn = meshin
        Me.meshOut = meshout
        Me.xmin = xmin
        Me.ymin = ymin
        Me.zmin = zmin
        Me.xmax = xmax
        Me.ymax = ymax
        Me.zmax = zmax
    End Sub

    ''' <summary>
    ''' i becomes the Gmsh field index; the untyped parameters are late bound, so outputfile only
    ''' needs a WriteLine method.
    ''' </summary>
    Sub recordField(ByVal i, ByVal outputfile)
        outputfile.WriteLine("Field[" & i & "] = Box;")
        ' Invariant culture keeps the decimal point a period whatever the machine's locale, as the
        ' Gmsh script syntax needs.
        Dim inv As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        outputfile.WriteLine("Field[" & i & "].VIn = " & meshIn.ToString(inv) & ";")
        outputfile.WriteLine("Field[" & i & "].VOut = " & meshOut.ToString(inv) & ";")
        outputfile.WriteLine("Field[" & i & "].XMin = " & xmin.ToString(inv) & ";")
        outputfile.WriteLine("Field[" & i & "].XMax = " & xmax.ToString(inv) & ";")
        outputfile.WriteLine("Field[" & i & "].YMin = " & ymin.ToString(inv) & ";")
        outputfile.WriteLine("Field[" & i & "].YMax = " & ymax.ToString(inv) & ";")
        outputfile.WriteLine("Field[" & i & "].ZMin = " & zmin.ToString(inv) & ";")
        outputfile.WriteLine("Field[" & i & "].ZMax = " & zmax.ToString(inv) & ";")
    End Sub

End Class
