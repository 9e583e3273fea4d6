''' <summary>
''' Writes imposed-displacement lines for one shell node, one line for each of the directions 1, 2
''' and 3, each a direction component times a scale from FactorField(stg).getFactor at the node's
''' coordinates. The base record writes nothing, and the two subclasses pick the direction: one
''' points from the node toward its projection on a centerline, the other uses a fixed vector.
''' FactorField must be filled, with an entry for each stage index passed as stg, before record is
''' called; record never reads IsActive.
''' </summary>
Public Class FEimposedDispShell3D

    Public IsActive() As Boolean
    Public FactorField() As FEFactorField3D

    Public Overridable Sub record(ByRef outputFile As System.IO.StreamWriter, ByRef stg As Integer, ByRef nodeid As Integer, ByRef xo As Double, ByRef yo As Double, ByRef zo As Double)

    End Sub

End Class

''' <summary>
''' Direction depends on where the node is, so nodes on a cylinder around the centerline get
''' different directions.
''' </summary>
Public Class FEimposedDispShell3D_CylinderCenterOriented
    Inherits FEimposedDispShell3D
    Public centerline As FEline3D

    Public Sub New(ByRef isactive() As Boolean, ByRef centerline As FEline3D)
        Me.IsActive = isactive
        Me.centerline = centerline
    End Sub

    Public Overrides Sub record(ByRef outputFile As System.IO.StreamWriter, ByRef stg As Integer, ByRef nodeid As Integer, ByRef xo As Double, ByRef yo As Double, ByRef zo As Double)
        Dim pp() As Double = centerline.ProjectPointToLine(xo, yo, zo)
        ' The vector runs from the node to the foot of its perpendicular on the centerline and
        ' goes through norm3D before it is scaled, so the sign points inward toward the axis.
        Dim N() As Double = LinearAlgebra3D.norm3D({pp(0) - xo, pp(1) - yo, pp(2) - zo})
        Dim factor As Double = FactorField(stg).getFactor(xo, yo, zo)

        ' Example: nodeid 5, N = {0, 0.6, 0.8}, factor 2 gives the lines "ImposedDisplacement 5 1
        ' 0", "... 2 1.2" and "... 3 1.6".
        outputFile.WriteLine("ImposedDisplacement " & nodeid & " 1 " & N(0) * factor)
        outputFile.WriteLine("ImposedDisplacement " & nodeid & " 2 " & N(1) * factor)
        outputFile.WriteLine("ImposedDisplacement " & nodeid & " 3 " & N(2) * factor)
    End Sub

End Class

Public Class FEimposedDispShell3D_SingleDirection
    Inherits FEimposedDispShell3D
    Public centerline As FEline3D
    Private N() As Double

    ''' <summary>
    ''' N is an array, so the class keeps a reference to the caller's array; later changes to it
    ''' change every record call.
    ''' </summary>
    Public Sub New(ByRef isactive() As Boolean, ByRef N() As Double)
        Me.IsActive = isactive
        Me.centerline = centerline
        Me.N = N
    End Sub

    Public Overrides Sub record(ByRef outputFile As System.IO.StreamWriter, ByRef stg As Integer, ByRef nodeid As Integer, ByRef xo As Double, ByRef yo As Double, ByRef zo As Double)
        ' The same N is used for every node, and only the factor varies with position and stage.
        Dim factor As Double = FactorField(stg).getFactor(xo, yo, zo)

        outputFile.WriteLine("ImposedDisplacement " & nodeid & " 1 " & N(0) * factor)
        outputFile.WriteLine("ImposedDisplacement " & nodeid & " 2 " & N(1) * factor)
        outputFile.WriteLine("ImposedDisplacement " & nodeid & " 3 " & N(2) * factor)
    End Sub

End Class
