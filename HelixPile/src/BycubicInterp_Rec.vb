' Fits a bicubic surface z = [x^3 x^2 x 1] * F * [y^3 y^2 y 1]^T through sixteen mesh points on a
' four-by-four rectangular grid, and then samples that surface. The constructor collects the
' distinct x and y values, sorts them, records the bounds and solves for the coefficient matrix
' Fun, which every later call reads. Get_Z_for_XY evaluates the surface inside the rectangle.
' GenTrianglesfromGrid samples it on a uniform grid and appends two triangles per cell to
' GenTriangles.
Imports DeepEx
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double

Public Class BycubicInterp_Rec
    ''' <summary>
    ''' Assigning Nothing to a Double gives 0, so before a fit every bound is zero.
    ''' </summary>
    Public Xmin As Double = Nothing
    Public Xmax As Double = Nothing
    Public Ymin As Double = Nothing
    Public Ymax As Double = Nothing
    Public Xvals As New List(Of Double)
    Public Yvals As New List(Of Double)
    Public Fun As DenseMatrix = New DenseMatrix(4, 4)
    Public GenTriangles As New List(Of surfaceTriangle)
    Public Sub New()

    End Sub
    Public Sub New(ByRef MeshPoints As List(Of surfacePoint))
        CreateFunctionForSquare(MeshPoints)
    End Sub

    ''' <summary>
    ''' Reads only the first and last entries, so ShortVariables must already have sorted the lists
    ''' in ascending order.
    ''' </summary>
    Private Sub GetMinMaxVars()
        Me.Xmin = Xvals(0)
        Me.Xmax = Xvals(Xvals.Count - 1)
        Me.Ymin = Yvals(0)
        Me.Ymax = Yvals(Yvals.Count - 1)
    End Sub
    Public Function IsInRec(ByRef X As Double, ByRef Y As Double) As Boolean
        If Xmin <= X And Xmax >= X And Ymin <= Y And Ymax >= Y Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' The row vector of x powers, times Fun, times the y powers gives a scalar. Outside the closed
    ''' rectangle the function returns Nothing instead of extrapolating.
    ''' </summary>
    Public Function Get_Z_for_XY(ByRef X As Double, ByRef Y As Double)
        If Xmin <= X And Xmax >= X And Ymin <= Y And Ymax >= Y Then
            Dim Xvec As DenseVector = New DenseVector(New Double() {X * X * X, X * X, X, 1})
            Dim Yvec As DenseVector = New DenseVector(New Double() {Y * Y * Y, Y * Y, Y, 1})
            Return Xvec * Me.Fun * Yvec
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The grid spans Xvals(0) to Xvals(3), so four values per axis are assumed. Triangles are
    ''' appended without clearing, so repeated calls accumulate. With NumberOfSquares = 2 each axis
    ''' has 3 nodes, giving 4 cells and 8 triangles.
    ''' </summary>
    Public Sub GenTrianglesfromGrid(ByRef NumberOfSquares As Integer)
        Dim XGrid As List(Of Double) = GenerateGrid(Xvals(0), Xvals(3), NumberOfSquares)
        Dim YGrid As List(Of Double) = GenerateGrid(Yvals(0), Yvals(3), NumberOfSquares)
        Dim AllSurfacePoints As New List(Of surfacePoint)
        For i = 0 To XGrid.Count - 1
            For j = 0 To YGrid.Count - 1
                AllSurfacePoints.Add(New surfacePoint(i + j, XGrid(i), YGrid(j), Get_Z_for_XY(XGrid(i), YGrid(j))))
                If i < XGrid.Count - 1 And j < YGrid.Count - 1 Then
                    Dim p1 As New surfacePoint(0, XGrid(i), YGrid(j), Get_Z_for_XY(XGrid(i), YGrid(j)))
                    Dim p2 As New surfacePoint(0, XGrid(i + 1), YGrid(j), Get_Z_for_XY(XGrid(i + 1), YGrid(j)))
                    Dim p3 As New surfacePoint(0, XGrid(i), YGrid(j + 1), Get_Z_for_XY(XGrid(i), YGrid(j + 1)))
                    Dim p4 As New surfacePoint(0, XGrid(i + 1), YGrid(j + 1), Get_Z_for_XY(XGrid(i + 1), YGrid(j + 1)))
                    ' The two triangles share the diagonal p2-p3 and together cover the cell p1,
                    ' p2, p4, p3.
                    GenTriangles.Add(New surfaceTriangle(0, p1, p2, p3))
                    GenTriangles.Add(New surfaceTriangle(1, p2, p4, p3))
                End If
            Next
        Next
    End Sub

    Private Sub CreateFunctionForSquare(ByRef MeshPoints As List(Of surfacePoint))
        Xvals.Clear() : Yvals.Clear()
        For i = 0 To MeshPoints.Count - 1
            ' The exact equality test skips an x value that is already collected, so sixteen grid
            ' points yield four x values.
            For j = 0 To Xvals.Count - 1
                If Xvals(j) = MeshPoints(i).x Then GoTo LoopNext
            Next
            Me.Xvals.Add(MeshPoints(i).x)
LoopNext:
            For j = 0 To Yvals.Count - 1
                If Yvals(j) = MeshPoints(i).y Then GoTo LoopNext2
            Next
            Me.Yvals.Add(MeshPoints(i).y)
LoopNext2:
        Next
        ShortVariables(Xvals) : ShortVariables(Yvals) : GetMinMaxVars()
        ' With Vx as the table of x powers, the fit needs Vx*F*Vy^T = Z, hence F = Vx^-1 * Z *
        ' (Vy^T)^-1. This makes the surface pass exactly through every grid node.
        Dim Kxm1 As DenseMatrix = Me.Createtable(Me.Xvals).Inverse
        Dim Kym1 As DenseMatrix = Me.Createtable(Me.Yvals).Transpose.Inverse
        Dim Zm As DenseMatrix = CreateZtable(MeshPoints, Me.Xvals, Me.Yvals)
        Dim Func As DenseMatrix = Kxm1 * Zm * Kym1
        Me.Fun = Func
    End Sub
    ''' <summary>
    ''' Sets Z(i,j) to the z of the point at (Xvals(i), Yvals(j)) by exact coordinate match. An
    ''' absent node stays 0, and a later duplicate point overwrites an earlier one.
    ''' </summary>
    Private Function CreateZtable(ByRef MeshPoints As List(Of surfacePoint), ByRef Xvals As List(Of Double), ByRef Yvals As List(Of Double))
        Dim Ztab As DenseMatrix = New DenseMatrix(4, 4)
        For i = 0 To Xvals.Count - 1
            For j = 0 To Yvals.Count - 1
                For k = 0 To MeshPoints.Count - 1
                    If Xvals(i) = MeshPoints(k).x And MeshPoints(k).y = Yvals(j) Then
                        Ztab(i, j) = MeshPoints(k).z
                    End If
                Next
            Next
        Next
        Return Ztab
    End Function
    ''' <summary>
    ''' Row i holds v^3, v^2, v, 1 for the i-th value. Fewer than four values leave zero rows, which
    ''' make the matrix singular.
    ''' </summary>
    Private Function Createtable(ByRef Values As List(Of Double)) As DenseMatrix
        Dim Tmatrix As DenseMatrix = New DenseMatrix(4, 4)
        For i = 0 To Values.Count - 1
            Dim tmp As Double = Values(i)
            Tmatrix(i, 0) = tmp * tmp * tmp
            Tmatrix(i, 1) = tmp * tmp
            Tmatrix(i, 2) = tmp
            Tmatrix(i, 3) = 1
        Next
        Return Tmatrix
    End Function
    Private Sub ShortVariables(ByRef ListToShort As List(Of Double))
        For i = 0 To ListToShort.Count - 1
            For j = i To ListToShort.Count - 1
                If ListToShort(j) < ListToShort(i) Then
                    Dim tmp As Double = ListToShort(i)
                    ListToShort(i) = ListToShort(j)
                    ListToShort(j) = tmp
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Returns NumberOfSquares + 1 evenly spaced nodes, with the last one set exactly to the
    ''' maximum so rounding cannot fall short. For example, min 0, max 3 and 3 squares give 0, 1, 2,
    ''' 3.
    ''' </summary>
    Private Function GenerateGrid(ByRef GridMinValue As Double, ByRef GridMaxValue As Double, ByRef NumberOfSquares As Double) As List(Of Double)
        Dim dl As Double = (GridMaxValue - GridMinValue) / NumberOfSquares
        Dim GridNode As New List(Of Double)
        For i As Integer = 0 To NumberOfSquares
            If i = NumberOfSquares Then
                GridNode.Add(GridMaxValue)
            Else
                GridNode.Add(GridMinValue + dl * i)
            End If
        Next
        Return GridNode
    End Function

End Class
