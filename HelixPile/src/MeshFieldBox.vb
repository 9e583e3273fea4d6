''' <summary>
''' Holds an axis-aligned box with an inside and an outside mesh size, and writes it as a Box field
''' in Gmsh .geo syntax. recordField emits one assignment per property under the field index the
''' caller supplies.
''' </summary>
Public Class MeshFieldBox

    Dim id As Integer
    Dim meshInSize As Double
    Dim meshOutSize As Double
    Dim xmin, ymin, zmin, xmax, ymax, zmax As Double
    Public Sub New(ByVal meshin As Double, ByVal meshout As Double, ByVal xmin As Double, ByVal ymin As Double, ByVal zmin As Double, ByVal xmax As Double, ByVal ymax As Double, ByVal zmax As Double)

        Me.meshInSize = meshin
        Me.meshOutSize = meshout
        Me.xmin = xmin
        Me.ymin = ymin
        Me.zmin = zmin

        Me.xmax = xmax
        Me.ymax = ymax
        Me.zmax = zmax
    End Sub

    ''' <summary>
    ''' Both parameters are untyped and late bound, so outputfile only needs a WriteLine method
    ''' accepting a string.
    ''' </summary>
    Sub recordField(ByVal i, ByVal outputfile)
        '    Field


        outputfile.WriteLine("Field" & "[" & i & "]" & " = Box" & ";")

        ' VIn is the size inside the box and VOut the size outside. Doubles are converted with the
        ' current culture, so a comma decimal separator would be written to the file.
        outputfile.WriteLine("Field" & "[" & i & "].VIn = " & meshInSize & ";")
        outputfile.WriteLine("Field" & "[" & i & "].VOut = " & meshOutSize & ";")
        outputfile.WriteLine("Field" & "[" & i & "].XMin = " & xmin & ";")
        outputfile.WriteLine("Field" & "[" & i & "].XMax = " & xmax & ";")
        outputfile.WriteLine("Field" & "[" & i & "].YMin = " & ymin & ";")
        outputfile.WriteLine("Field" & "[" & i & "].YMax = " & ymax & ";")
        outputfile.WriteLine("Field" & "[" & i & "].ZMin = " & zmin & ";")
        outputfile.WriteLine("Field" & "[" & i & "].ZMax = " & zmax & ";")

    End Sub

End Class
