''' <summary>
''' Moves a node in place. The base leaves it unchanged, while the cylinder version pushes it
''' radially onto the surface at distance R from a center line, keeping its projection on that line.
''' </summary>
Public Class postConGeom

    Public Overridable Sub ModifyNode(ByRef node As FEnode3D)

    End Sub


End Class
Public Class postConGeom_Cylinder
    Inherits postConGeom
    Dim CenterLine As FEline3D
    Dim R As Double
    Sub New(ByRef centerline As FEline3D, ByRef R As Double)

        Me.CenterLine = centerline
        Me.R = R

    End Sub
    Public Overrides Sub ModifyNode(ByRef node As FEnode3D)

        Dim pro() As Double = Me.CenterLine.ProjectPointToLine(node.x, node.y, node.z)
        Dim dproj() As Double = {node.x - pro(0), node.y - pro(1), node.z - pro(2)}
        Dim dn = Math.Sqrt(LinearAlgebra3D.dotproduct3D(dproj, dproj))
        If Math.Abs(dn - Me.R) < 0.000001 Then

        Else
            ' Scales the radial offset by R/dn. Example: with R = 2, a node 1 from the line moves
            ' out to 2.
            node.x = pro(0) + Me.R / dn * dproj(0)
            node.y = pro(1) + Me.R / dn * dproj(1)
            node.z = pro(2) + Me.R / dn * dproj(2)

        End If

    End Sub

End Class
